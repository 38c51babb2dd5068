Imports System.IO
Imports Docnet.Core
Imports Docnet.Core.Models
Imports Xunit

''' <summary>The treatment plan's records and its printed sheet, which need no WPF.</summary>
Public Class TreatmentPlanTests

    <Fact>
    Public Sub PlanIsSavedUnderItsDateAndMovedWithADateChange()
        Using base As New TestBase()
            Dim gr As New GlobalRegistry(False, True)
            Directory.CreateDirectory(Path.Combine(gr.GetPatientFolder("7"), "Clinical"))
            Dim digits = New String("0"c, 50).ToCharArray
            digits(22) = "2"c
            Dim CKI As New CKItem With {.Sakuseibi = #5/1/2024#, .KNo = "7"}
            CKI.KokuSubItem.Add(New CKSubItem With {.Shishiki = New String(digits), .Suryo = 1})
            Assert.True(CKFile.Save(gr, "7", CKI, Nothing))

            ' The date changed from 1 May to 3 May: the plan is written anew and the old file goes.
            CKI.Sakuseibi = #5/3/2024#
            Assert.True(CKFile.Save(gr, "7", CKI, #5/1/2024#))
            Assert.False(File.Exists(CKFile.FileName(gr, "7", #5/1/2024#)))

            Dim plans = CKFile.Load(gr, "7")
            Assert.Equal(#5/3/2024#, Assert.Single(plans).Sakuseibi)
            CKFile.ReadShishiki(plans(0))
            Assert.Equal(2, plans(0).KokuSubItem(0).S(23))
            Assert.Equal(0, plans(0).KokuSubItem(0).S(22))
        End Using
    End Sub

    ''' <summary>True when something is painted in the box x, y, w, h (points) of the first page.</summary>
    Private Shared Function Painted(pdf As String, x As Integer, y As Integer, w As Integer, h As Integer) As Boolean
        Using doc = DocLib.Instance.GetDocReader(pdf, New PageDimensions(1.0)), page = doc.GetPageReader(0)
            Dim px = page.GetImage(), pw = page.GetPageWidth()
            For yy = y To y + h
                For xx = x To x + w
                    If px((yy * pw + xx) * 4 + 3) > 0 Then Return True
                Next
            Next
        End Using
        Return False
    End Function

    <Fact>
    Public Sub SheetMarksEachRowsTeethAndTotalWhereTheLayoutSays()
        Using base As New TestBase()
            Dim gr As New GlobalRegistry(False, True)
            Dim PP As New CKPrint With {.KSubItem = New CKISubItemPrint With {.X = 50, .Y = 100, .MarginY = 40, .S1X = 100, .S2X = 250, .SMarginX = 15, .VX = 400}}
            Dim r1 As New CKSubItem With {.Meisyo2 = "1", .Meisyo3 = "本"}
            r1.S(11) = 1
            Dim sheet As New CKSheet(gr, gr.BS) With {.KI = New KanjyaItem With {.KaruteNo = "7"}, .PP = PP,
                .CKI = New CKItem With {.Sakuseibi = Today}, .KRows = New List(Of CKSubItem) From {r1, New CKSubItem}}
            Dim pdf = Path.Combine(base.Folder, "ck.pdf")
            Assert.True(sheet.MakePDF(pdf), sheet.LastError)

            ' Tooth 11 is the eighth place of quadrant 1 (8 to 1 from the left): x = 50 + 100 + 7 x 15.
            Assert.True(Painted(pdf, 255, 100, 10, 10))
            Assert.False(Painted(pdf, 150, 100, 90, 10))
            Assert.True(Painted(pdf, 450, 100, 10, 10))
            ' The second row has no marks and no total.
            Assert.False(Painted(pdf, 50, 140, 500, 10))
            Assert.False(File.Exists(pdf & ".base.pdf"))
        End Using
    End Sub
End Class
