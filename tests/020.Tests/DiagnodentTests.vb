Imports System.Drawing
Imports System.IO
Imports Xunit

''' <summary>
''' Diagnodent.exe's exam work that needs no window: a new exam from the patient's chart, saving an
''' exam with its points and chart picture, a date change, and the windowless -a start, which the
''' licence check stops here.
''' </summary>
Public Class DiagnodentTests
    Implements IDisposable

    ReadOnly Base As New TestBase()
    ReadOnly gr As New GlobalRegistry(False, True)
    ReadOnly BS As New BaseSettingInfo With {.ColorInfo = New ColorItem}
    ReadOnly KI As New KanjyaItem With {.KaruteNo = "7", .KanjyaMei = "歯科 太郎"}

    Public Sub Dispose() Implements IDisposable.Dispose
        Base.Dispose()
    End Sub

    Function PatientFile(Name As String) As String
        Return Path.Combine(gr.GetPatientFolder("7"), Name)
    End Function

    <Fact>
    Public Sub NewExamTakesTheTeethFromThePatientsChart()
        KI.ShishikiSave = "0123456700" & New String("1"c, 40)
        Dim DD = NewExam(KI, #5/1/2024#)
        Assert.Equal("0121333300" & New String("1"c, 40), DD.KensashiSave)
        Assert.Equal(#5/1/2024#, DD.Kensabi)
        ' A patient without a chart gets the default one.
        KI.ShishikiSave = ""
        Assert.Equal("00000000001111111300111111130011111113001111111300", NewExam(KI, Today).KensashiSave)
    End Sub

    <Fact>
    Public Sub SaveScoresEachToothByItsHighestReadingAndDrawsTheChart()
        Dim DD = NewExam(KI, #5/1/2024#)
        For n = 11 To 48
            DD.Kensashi(n) = 1
        Next
        ' Highest readings 16, 30, 31, 32 and 15 against the bands >15 (1 point), >21 (50), >31 (2500).
        For Each r In New Integer()() {({11, 16}), ({12, 21}), ({12, 30}), ({13, 31}), ({14, 32}), ({15, 15})}
            DD.Data.Add(New DiagSubItem With {.sNo = r(0), .Value = r(1)})
        Next
        Directory.CreateDirectory(PatientFile("Clinical"))
        Directory.CreateDirectory(PatientFile("CP"))
        Assert.True(SaveExam(gr, BS, KI, "7", DD, Nothing, New Diag))
        Dim Saved = LoadExams(gr, "7").Single
        Assert.Equal(1 + 50 + 50 + 2500, Saved.Point)
        Assert.Equal(6, Saved.Data.Count)
        Assert.Equal("0000000000" & New String("1"c, 38) & "00", Saved.KensashiSave)
        Using bmp As New Bitmap(Path.Combine(gr.GetPatientFolder("7"), "CP", "DIAG20240501.jpg"))
            Assert.True(bmp.Width > 0)
        End Using
        Dim Info = CType(GlobalRegistry.NXmlClass.LoadXmlClass(PatientFile("CP\DIAG20240501.xml"), GetType(ImageInfomation)), ImageInfomation)
        Assert.Equal("Clinical\DIAG20240501.xml", Info.SourceFile)

        ' A date change: saved under the new date, the old date's files go.
        DD.Kensabi = #6/1/2024#
        Assert.True(SaveExam(gr, BS, KI, "7", DD, #5/1/2024#, New Diag))
        Assert.Equal(#6/1/2024#, LoadExams(gr, "7").Single.Kensabi)
        Assert.False(File.Exists(PatientFile("CP\DIAG20240501.jpg")))
        Assert.True(File.Exists(PatientFile("CP\DIAG20240601.jpg")))
    End Sub

    <Fact>
    Public Sub WindowlessStartStopsAtTheLicence()
        Dim Said As New StringWriter
        Dim Was = Console.Error
        Console.SetError(Said)
        Try
            Assert.Equal(0, MakePicture({"/c", "7", "/d", "2024/05/01", "/a"}))
        Finally
            Console.SetError(Was)
        End Try
        Assert.Equal("ライセンス登録を行ってください", Said.ToString.Trim)
        Assert.False(Directory.Exists(PatientFile("Clinical")))
    End Sub
End Class
