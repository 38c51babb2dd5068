Imports System.IO
Imports Xunit

''' <summary>
''' The extension-code window on a clinic licence that the test makes: an expired one, which no
''' licence check passes. The codes here are refused; none extends it.
''' </summary>
Public Class CodeEntryTests
    Implements IDisposable

    Private ReadOnly Base As New TestBase()

    Public Sub Dispose() Implements IDisposable.Dispose
        Base.Dispose()
    End Sub

    ''' <summary>Enters the code for a clinic with this PID and TEL; returns the messages shown.</summary>
    Private Function Enter(ByVal Code As String(), ByVal PID As String, ByVal TEL As String) As List(Of String)
        Assert.True(New GlobalRegistry(False).SetIinInfo(New IINInfo With {.Name = "Sakura Dental", .PID = PID, .TEL = TEL, .YukoKigen = #2020/01/01#}))
        Dim iin As Byte() = File.ReadAllBytes(Path.Combine(Base.Folder, "Iin.xml"))
        Dim f As New Form1
        Using d As New Dialogs(f)
            f.Show()
            f.t1.Text = Code(0) : f.t2.Text = Code(1) : f.t3.Text = Code(2) : f.t4.Text = Code(3)
            f.CmdOK.PerformClick()
            f.Close()
            f.Dispose()
            Assert.Equal(iin, File.ReadAllBytes(Path.Combine(Base.Folder, "Iin.xml")))
            Return d.Seen
        End Using
    End Function

    <Fact>
    Public Sub AMadeCodeIsRefused()
        Assert.Equal({"このコードはご利用になれません(E=11)"}, Enter({"1234", "5678", "90AB", "CDEF"}, "AB0000001234", "03-1234-5678"))
    End Sub

    ''' <summary>
    ''' 0105-3000-E007-0000 holds 0x1300000 and 0xE00 days from 2001/01/01 (2010/10/24):
    ''' 0x1300000 - 0xE00 * 5348 + 345678 (the TEL's last six digits) is PID 0001101390.
    ''' </summary>
    <Fact>
    Public Sub TheCodeDecodesToThePidOfTheClinicsTelephoneAndItsDate()
        Dim code = {"0105", "3000", "E007", "0000"}
        ' PID and TEL fit; the date has passed.
        Assert.Equal({"このコードはご利用になれません(E=21)"}, Enter(code, "AB0001101390", "03-1234-5678"))
        Assert.Equal({"このコードはご利用になれません(E=21)"}, Enter(code, "AB0001101390", "(03)1234-5678"))
        ' Another telephone or another PID.
        Assert.Equal({"このコードはご利用になれません(E=11)"}, Enter(code, "AB0001101390", "03-1234-5679"))
        Assert.Equal({"このコードはご利用になれません(E=11)"}, Enter(code, "AB0001101391", "03-1234-5678"))
    End Sub

    ''' <summary>Typed as the window shows it, with dashes: each box passes on after four characters.</summary>
    <Fact>
    Public Sub ADashIsDroppedAndAnEmptiedBoxStaysEmpty()
        Assert.True(New GlobalRegistry(False).SetIinInfo(New IINInfo With {.Name = "Sakura Dental", .PID = "AB0000001234", .TEL = "03-1234-5678", .YukoKigen = #2020/01/01#}))
        Using f As New Form1
            f.Show()
            f.t1.Focus()
            For Each c In "0105-3000"
                CType(f.ActiveControl, TextBox).Text &= c
            Next
            Assert.Equal({"0105", "3000", ""}, {f.t1.Text, f.t2.Text, f.t3.Text})
            f.t2.Text = ""
            Assert.Equal("", f.t2.Text)
        End Using
    End Sub

    <Fact>
    Public Sub CodesThatAreNotSixteenHexDigitsAreRejectedBeforeDecoding()
        Assert.Equal({"コードが正しくありません"}, Enter({"1234", "5678", "90AB", "CDEZ"}, "AB0000001234", "03-1234-5678"))
        Assert.Equal({"コードが正しくありません"}, Enter({"1234", "5678", "90AB", "CD F"}, "AB0000001234", "03-1234-5678"))
    End Sub
End Class
