Imports System.IO

''' <summary>
''' The print window of the treatment plan: PL lists the CK layouts (Master\CK), the plan of
''' MWindow is filled into the chosen one (CKSheet) and shown in PdfV, and CmdPrint prints it on the
''' suite's printer. The previews are kept in MyDocuments\Tatsujin6\CK until the window closes.
''' </summary>
Partial Public Class WinPrint
    Public Property MWindow As MainWindow
    Public Property KI As KanjyaItem
    Public Property gr As GlobalRegistry
    Public Property BS As BaseSettingInfo

    Private ReadOnly TempFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Tatsujin6\CK")

    Private Sub Preview(PP As CKPrint)
        If PP Is Nothing Then Exit Sub
        Dim w = MWindow
        Dim s As New CKSheet(gr, BS) With {.KI = KI, .PP = PP, .CKI = w.CKI, .Plaque = w.Plaque, .Pocket = w.Pocket,
            .Kokujyoho = w.Kokujyoho, .KokuMaster = w.KKMaster, .RC = w.RC, .KRows = Rows(w.KokuL), .CRows = Rows(w.CL), .PRows = Rows(w.PL)}
        Dim fn As String = Path.Combine(TempFolder, Now.ToString("yyyyMMddHHmmss") & ".pdf")
        If s.MakePDF(fn) Then
            PdfV.LoadFile(fn)
        Else
            MessageBox.Show("エラーが発生し、印刷プレビューを作成できませんでした" & vbCrLf & s.LastError)
        End If
    End Sub

    ''' <summary>The rows of a list as shown: tooth marks, the total or the choice, the unit.</summary>
    Private Shared Function Rows(l As CKList) As List(Of CKSubItem)
        Return (From i In l.Items Select New CKSubItem With {.S = i.Item.S, .Meisyo3 = i.Item.Meisyo3,
            .Meisyo2 = If(i.Cmb IsNot Nothing, CStr(i.Cmb.SelectedItem), i.tGokei.Text)}).ToList
    End Function

    Private Sub WinPrint_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Preview(PL.FirstItem)
    End Sub

    Private Sub PL_ItemChanged(sender As Object, e As RoutedEventArgs) Handles PL.ItemChanged
        Preview(PL.SelectedItem)
    End Sub

    Private Sub CmdPrint_Click(sender As Object, e As RoutedEventArgs) Handles CmdPrint.Click
        If PdfV.FileName = "" Then Exit Sub
        Dim ps As New PrinterSetting
        ps.SetTPPrinter()
        Try
            PdfV.PrintWithDialog()
        Finally
            ps.SetDefPrinter()
        End Try
    End Sub

    Private Sub CmdClose_Click(sender As Object, e As RoutedEventArgs) Handles CmdClose.Click
        Me.Close()
    End Sub

    Private Sub WinPrint_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            PdfV.Close()
            For Each f In New DirectoryInfo(TempFolder).GetFiles()
                f.Delete()
            Next
        Catch ex As Exception
        End Try
    End Sub
End Class
