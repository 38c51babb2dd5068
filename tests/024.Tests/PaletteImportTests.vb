Imports System.IO
Imports Xunit

''' <summary>
''' The import run as FrmMain does it, against exam files that the MIC.API stand-in reads from
''' PALETTE_DATA.
''' </summary>
Public Class PaletteImportTests

    Private Const Exam As String = "<ArrayOfKensahyoData><KensahyoData Date=""2024-05-01T10:00:00"" KensaPoints=""3""><Pockets>" &
        "<PocketAndMobility FDI=""16"" Mobility=""1"" EPP=""3 4 5 3 2 6"" Blood=""false true false false false true""/>" &
        "<PocketAndMobility FDI=""55"" EPP=""2 2 2 2 2 2"" Blood=""false false false false false false""/></Pockets>" &
        "<PlaqueScores><PlaqueScore FDI=""16"" PCR=""true false false true""/><PlaqueScore FDI=""36"" PCR=""false false false false""/></PlaqueScores>" &
        "</KensahyoData></ArrayOfKensahyoData>"

    ''' <summary>A data folder with patient 12 registered, and exams on the server for 12 and 13.</summary>
    Private Function MakeData(base As TestBase) As String
        GlobalRegistry.NXmlClass.SaveXmlClass(Path.Combine(base.Folder, "BS.xml"), New BaseSettingInfo With {.ColorInfo = New ColorItem}, GetType(BaseSettingInfo))
        Directory.CreateDirectory(Path.Combine(base.Folder, "12"))
        GlobalRegistry.NXmlClass.SaveXmlClass(Path.Combine(base.Folder, "12", "KI12.xml"), New KanjyaItem With {.KaruteNo = "12", .KanjyaMei = "山田 花子"}, GetType(KanjyaItem))
        Dim server As String = Path.Combine(base.Folder, "palette")
        Directory.CreateDirectory(server)
        File.WriteAllText(Path.Combine(server, "12.xml"), Exam)
        File.WriteAllText(Path.Combine(server, "13.xml"), Exam)
        Environment.SetEnvironmentVariable("PALETTE_DATA", server)
        Return Path.Combine(base.Folder, "12")
    End Function

    Private Function Run(first As String, last As String, Optional keep As Boolean = False) As List(Of String)
        Using f As New FrmMain
            f.Show()
            f.tStart.Text = first
            f.tEnd.Text = last
            f.Chk.Checked = keep
            Using d As New Dialogs(f)
                f.CmdOK.PerformClick()
                Assert.False(f.Visible)
                Return d.Seen
            End Using
        End Using
    End Function

    <Fact>
    Public Sub ExamsOfTheRangeBecomePocketAndPlaqueRecordsWithCharts()
        Using base As New TestBase()
            Dim patient As String = MakeData(base)

            Assert.Equal({"終了しました"}, Run("12", "13"))

            Dim pj = CType(GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(patient, "Clinical", "POCKET20240501.xml"), GetType(PocketItem)), PocketItem)
            Assert.Equal(PocketModeEnum.Mode6, pj.PMode)
            Assert.Equal(PocketBloodModeEnum.PocketBloodBui, pj.BMode)
            Assert.Equal("1", pj.KensashiSave.Substring(15, 1))
            Assert.Equal("2", pj.KensashiSave.Substring(14, 1))
            Assert.Equal({"03", "04", "05", "03", "02", "06"}, Enumerable.Range(1, 6).Select(Function(j) pj.PocketSave(j).Substring(30, 2)))
            Assert.Equal("1", pj.SyuketsuSave(2).Substring(15, 1))
            Assert.Equal("1", pj.DoyoSave.Substring(15, 1))
            Assert.Equal(2, pj.ToothCount)
            Assert.Equal(1, pj.Count6)

            Dim pl = CType(GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(patient, "Clinical", "PLAQUE20240501.xml"), GetType(PlaqueItem)), PlaqueItem)
            Assert.Equal(25, pl.Pcr)
            Assert.Equal("1", pl.PlaqueSave(2).Substring(15, 1))

            For Each f In {"POCKET20240501.jpg", "POCKET20240501_4.jpg", "POCKET20240501.xml", "PLAQUE20240501.jpg", "PLAQUE20240501_1.jpg", "PLAQUE20240501.xml"}
                Assert.True(File.Exists(Path.Combine(patient, "CP", f)), f)
            Next
            Dim log As String = File.ReadAllText(Directory.GetFiles(Path.Combine(base.Folder, "LOG"), "*.txt", SearchOption.AllDirectories).Single)
            Assert.Contains("(Paletteインポート保存)20240501", log)
            Assert.Contains("Paletteインポート保存しました", log)
            Assert.DoesNotContain(vbTab & "13" & vbTab, log)
            Assert.False(Directory.Exists(Path.Combine(base.Folder, "13", "Clinical")))
        End Using
    End Sub

    ''' <summary>With the keep option an existing record stays; without it, it is replaced.</summary>
    <Fact>
    Public Sub KeepOptionLeavesExistingRecords()
        Using base As New TestBase()
            Dim patient As String = MakeData(base)
            Directory.CreateDirectory(Path.Combine(patient, "Clinical"))
            Dim pocket As String = Path.Combine(patient, "Clinical", "POCKET20240501.xml")
            File.WriteAllText(pocket, "kept")

            Run("12", "", True)
            Assert.Equal("kept", File.ReadAllText(pocket))
            Assert.True(File.Exists(Path.Combine(patient, "Clinical", "PLAQUE20240501.xml")))

            Run("12", "")
            Assert.NotEqual("kept", File.ReadAllText(pocket))
        End Using
    End Sub
End Class
