Imports System.Drawing
Imports System.IO
Imports Docnet.Core
Imports Docnet.Core.Models
Imports Microsoft.Win32
Imports Xunit

''' <summary>The UI kit's logic that runs without WPF: chart figures, paths, indexes and pictures.</summary>
Public Class UIHelperTests

    ' A pocket exam of teeth 11 and 12 (six sites each) in the saved string form.
    Private Shared Function Exam(BMode As PocketBloodModeEnum) As PocketItem
        Dim pj As New PocketItem With {.PMode = PocketModeEnum.Mode6, .BMode = BMode}
        Dim teeth = New String("0"c, 50).ToCharArray
        teeth(10) = "1"c : teeth(11) = "1"c
        pj.KensashiSave = New String(teeth)
        pj.DoyoSave = New String("0"c, 50)
        pj.TaisyukuSave = New String("0"c, 100)
        pj.FuchakuSave = New String("0"c, 100)
        Dim depth11 = {0, 3, 4, 5, 6, 2, 2}
        For j = 1 To 6
            Dim d = New String("0"c, 100).ToCharArray
            d(20) = "0"c : d(21) = CChar(CStr(depth11(j)))
            d(23) = "2"c
            pj.PocketSave(j) = New String(d)
            pj.AlSave(j) = New String("0"c, 100)
            Dim b = New String("0"c, 50).ToCharArray
            If j = 1 Then b(10) = "1"c
            If j = 2 Then b(11) = "1"c
            pj.SyuketsuSave(j) = New String(b)
            pj.GBISave(j) = New String("0"c, 50)
            pj.HainoSave(j) = New String("0"c, 50)
            pj.FurcationSave(j) = New String("0"c, 50)
        Next
        Return pj
    End Function

    <Fact>
    Public Sub PocketExamFiguresAreComputedFromTheSavedSites()
        Dim KI As New KanjyaItem
        Dim pj = Exam(PocketBloodModeEnum.PocketBloodBui)
        PPFunction.CalcPocket(pj, KI, New BaseSettingInfo)
        Assert.Equal(2, pj.ToothCount)
        Assert.Equal(12, pj.AllCount)
        Assert.Equal(2, pj.Count4)
        Assert.Equal(1, pj.Count6)
        Assert.Equal(17, pj.PI4)
        Assert.Equal(8, pj.PI6)
        Assert.Equal(0, pj.Count4ha)
        Assert.Equal(50, pj.PI6ha)
        Assert.Equal(2, pj.Countb)
        Assert.Equal(17, pj.BOP)
        Assert.Equal(2.8F, pj.PDAve)
        Assert.Equal(17.9, pj.PISA)

        ' Bleeding marked by tooth: site 1 stands for all six sites of tooth 11.
        pj = Exam(PocketBloodModeEnum.PocketBloodHa)
        PPFunction.CalcPocket(pj, KI, New BaseSettingInfo)
        Assert.Equal(6, pj.Countb)
        Assert.Equal(50, pj.BOP)
    End Sub

    <Fact>
    Public Sub NameRuleTurnsPatientAndPictureIntoAPath()
        Dim K As New KanjyaItem With {.KaruteNo = "201", .KanjyaMei = "山田", .Furigana = "やまだ"}
        Dim ii As New ImageInfomation With {.ImageType = ImageTypeEnum.Dental}
        Dim p = Functions.ChangePathFromNameRule("#KNO6#-#KMEI#\#KNOM2#\#F1#\#DATE#_#ID#_#ITYPE#", "C:\x\pic01.jpg", #1/2/2024#, "", K, ii)
        Assert.Equal("000201-山田\2\や\20240102_pic01_Dental", p)
        ' Characters a file name cannot hold are dropped; without a patient the tokens stay.
        Assert.Equal("#KNO#a-b", Functions.ChangePathFromNameRule("#KNO#<a>-b?", "", Nothing, "x"))
    End Sub

    <Fact>
    Public Sub PictureIndexListsPatientPicturesAndForgetsRemovedOnes()
        Using base As New TestBase()
            Dim gr As New GlobalRegistry(False, True)
            Dim pat = gr.GetPatientFolder("123")
            For Each d In {"DE", "Clinical", "TrashBox"}
                Directory.CreateDirectory(Path.Combine(pat, d))
                GlobalRegistry.NXmlClass.SaveXmlClass(Path.Combine(pat, d, "a.xml"), New ImageInfomation With {.ID = d}, GetType(ImageInfomation))
            Next
            Assert.True(Functions.CreateCacheList("123", gr))
            Dim PL As List(Of ImageInfomation) = GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(pat, "PL.xml"), GetType(List(Of ImageInfomation)))
            Assert.Equal({"DE"}, PL.Select(Function(c) c.ID).ToArray)

            Assert.True(Functions.DeleteChacheList("123", Path.Combine(pat, "DE", "a.xml"), gr))
            PL = GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(pat, "PL.xml"), GetType(List(Of ImageInfomation)))
            Assert.Empty(PL)
        End Using
    End Sub

    <Fact>
    Public Sub BackupCheckWantsABackupOfTheLastSixDays()
        Using base As New TestBase()
            Dim gr As New GlobalRegistry(False, True)
            Dim BS As New BaseSettingInfo
            Assert.False(Functions.CheckBackupStatus(gr, BS))
            Directory.CreateDirectory(Path.Combine(base.Folder, "LOG"))
            Dim f = Path.Combine(base.Folder, "LOG", "LastBackup.txt")
            File.WriteAllText(f, Today.AddDays(-6).ToString("yyyy/MM/dd"))
            Assert.True(Functions.CheckBackupStatus(gr, BS))
            File.WriteAllText(f, Today.AddDays(-7).ToString("yyyy/MM/dd"))
            Assert.False(Functions.CheckBackupStatus(gr, BS))
            BS.NotCheckBackup = True
            Assert.True(Functions.CheckBackupStatus(gr, BS))
        End Using
    End Sub

    <Fact>
    Public Sub MyPageFolderFollowsTheViewersNumberingRule()
        Using base As New TestBase()
            File.WriteAllText(Path.Combine(base.Folder, "Common.xml"), "<CommonSettingItem><Patientrool>9</Patientrool></CommonSettingItem>")
            Using key = Registry.LocalMachine.CreateSubKey("SOFTWARE\WOW6432Node\Cyvinex\YView")
                key.SetValue("BaseFolder", base.Folder)
            End Using
            Try
                Assert.Equal(Path.Combine(base.Folder, "000000123", "PDF"), Functions.GetAGDataFolder(Nothing, "123"))
            Finally
                Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\WOW6432Node\Cyvinex\YView")
            End Try
            Assert.Equal("", Functions.GetAGDataFolder(Nothing, "123"))
        End Using
    End Sub

    <Fact>
    Public Sub PicturePickersSkipThumbnailsTrashAndUnrecordedCharts()
        Using base As New TestBase()
            Dim Pic = Function(rel As String)
                          Dim f = Path.Combine(base.Folder, rel)
                          Directory.CreateDirectory(Path.GetDirectoryName(f))
                          File.WriteAllText(f, "")
                          Return New FileInfo(f)
                      End Function
            Assert.True(CheckLoadFile.CheckLoadFileName(Pic("1/DE/a.jpg")))
            Assert.False(CheckLoadFile.CheckLoadFileName(Pic("1/DE/Thumbnail/a.jpg")))
            Assert.False(CheckLoadFile.CheckLoadFileName(Pic("1/TrashBox/old/a.jpg")))
            Assert.False(CheckLoadFile.CheckLoadFileName(Pic("1/CP/PLAQUE20240101.jpg")))
            Pic("1/CP/PLAQUE20240101.xml")
            Assert.True(CheckLoadFile.CheckLoadFileName(New FileInfo(Path.Combine(base.Folder, "1/CP/PLAQUE20240101.jpg"))))
        End Using
    End Sub

    <Fact>
    Public Sub BrightnessContrastAndResizeWorkOnTheImage()
        Using bmp As New Bitmap(10, 10)
            Using g = Graphics.FromImage(bmp)
                g.Clear(Color.FromArgb(100, 100, 100))
            End Using
            Using b As Bitmap = ImageOperation.Brightness(bmp, 51), flat As Bitmap = ImageOperation.Contrast(bmp, -100),
                  strong As Bitmap = ImageOperation.Contrast(bmp, 100), small As Bitmap = ImageOperation.Resize(bmp, 5, 0)
                Assert.InRange(CInt(b.GetPixel(3, 3).R), 150, 152)
                Assert.InRange(CInt(flat.GetPixel(3, 3).R), 127, 128)
                Assert.InRange(CInt(strong.GetPixel(3, 3).R), 72, 73)
                Assert.Equal(New Size(5, 5), small.Size)
            End Using
            Assert.Equal(100, bmp.GetPixel(3, 3).R)
            Assert.Null(ImageOperation.Resize(bmp, 10, 0))
        End Using
    End Sub

    <Fact>
    Public Sub ChartLayoutIsFilledIntoAPdf()
        Using base As New TestBase()
            Dim gr As New GlobalRegistry(False, True)
            Dim KI As New KanjyaItem With {.KaruteNo = "5", .KanjyaMei = "山田"}
            Dim cp = Path.Combine(gr.GetPatientFolder("5"), "CP")
            Directory.CreateDirectory(cp)
            Using bmp As New Bitmap(40, 20)
                bmp.Save(Path.Combine(cp, "DIAG20240301.jpg"), Imaging.ImageFormat.Jpeg)
            End Using
            Dim MP As New MakePDF(gr, New BaseSettingInfo) With {.KI = KI, .Title = "報告", .Date1 = #3/1/2024#,
                .Diag1 = New DiagItem With {.Kensabi = #3/1/2024#, .TantoIshi = "佐藤"}}
            MP.Filename = Path.Combine(base.Folder, "out", "a.pdf")
            Assert.False(MP.MakePDF(""))
            Assert.NotEqual("", MP.LastError)

            MP.PP = New PPPrint With {.Diag1 = New PictureRectange(10, 10, 200, 100),
                .Others = New List(Of BikoPositionItem) From {New BikoPositionItem With {.StringFormat = "#KNO# #KMEI# #TITLE# #DATE#", .FontSize = 12, .Color = "#000000", .Print = New PictureRectange(10, 120, 300, 40)}}}
            Assert.True(MP.MakePDF(""), MP.LastError)
            Assert.StartsWith("%PDF", File.ReadAllText(MP.Filename).Substring(0, 4))
            Assert.Equal("5 山田 報告 2024/03/01 佐藤", MP.FillText("#KNO# #KMEI# #TITLE# #DATE1# #TANTO1#"))
        End Using
    End Sub

    ''' <summary>How many painted pixels of the box x, y, w, h (points) of the PDF's first page match the colour.</summary>
    Private Shared Function Count(pdf As String, x As Integer, y As Integer, w As Integer, h As Integer, Match As Func(Of Integer, Integer, Integer, Boolean)) As Integer
        Using doc = DocLib.Instance.GetDocReader(pdf, New PageDimensions(2.0)), page = doc.GetPageReader(0)
            Dim px = page.GetImage(), pw = page.GetPageWidth(), n = 0
            For yy = y * 2 To (y + h) * 2 - 1
                For xx = x * 2 To (x + w) * 2 - 1
                    Dim i = (yy * pw + xx) * 4
                    If px(i + 3) > 0 AndAlso Match(px(i + 2), px(i + 1), px(i)) Then n += 1
                Next
            Next
            Return n
        End Using
    End Function

    <Fact>
    Public Sub ComparisonLayoutCarriesTheComparisonOfTheTwoExams()
        Using base As New TestBase()
            Dim gr As New GlobalRegistry(False, True)
            Dim pj1 = Exam(PocketBloodModeEnum.PocketBloodBui), pj2 = Exam(PocketBloodModeEnum.PocketBloodBui)
            pj1.Kensabi = #6/1/2024# : pj2.Kensabi = #3/1/2024#
            ' Tooth 12 was 5 deep at each site in the earlier exam, 2 now: shallower by 3.
            For j = 1 To 6
                pj2.PocketSave(j) = pj2.PocketSave(j).Remove(22, 2).Insert(22, "05")
            Next
            Dim MP As New MakePDF(gr, New BaseSettingInfo With {.ColorInfo = New ColorItem}) With {.KI = New KanjyaItem With {.KaruteNo = "5"},
                .Pok1 = pj1, .Pok2 = pj2, .PocketMode = True, .PocketList = New List(Of PocketItem) From {pj1, pj2},
                .PP = New PPPrint With {.Pocket1 = New PictureRectange(20, 20, 555, 400), .Pocket2 = New PictureRectange(20, 440, 555, 150)}}
            MP.Filename = Path.Combine(base.Folder, "hikaku.pdf")
            Dim Blue = Function(r As Integer, g As Integer, b As Integer) r < 170 And g > 190 And b > 190
            Dim Ink = Function(r As Integer, g As Integer, b As Integer) r + g + b < 600
            ' No chart is saved: Pocket1 shows the drawn comparison chart. A change of 3 reaches the
            ' threshold 3, so tooth 12 shows blue (shallower) in Pocket2; a threshold of 4 it does not.
            For Each Kbn In {3, 4}
                MP.PocketHikakuKbn = Kbn
                Assert.True(MP.MakePDF(""), MP.LastError)
                Assert.True(Count(MP.Filename, 20, 20, 555, 400, Ink) > 1000)
                Assert.Equal(Kbn = 3, Count(MP.Filename, 20, 440, 555, 150, Blue) > 100)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub PlaqueLayoutCarriesTheListedExamsWithTheirBrushes()
        Using base As New TestBase()
            Dim gr As New GlobalRegistry(False, True)
            Dim Brush = New List(Of ShikanBurashiItem) From {New ShikanBurashiItem With {.ID = 7, .DesignKbn = "SA", .Color = "#00FF00"},
                New ShikanBurashiItem With {.ID = 8, .DesignKbn = "SA", .Color = "#0000FF"}}
            Dim List As New List(Of PlaqueItem)
            ' Each exam has a green brush in space 14, the even months also a blue one in space 21.
            For m = 1 To 5
                Dim pj As New PlaqueItem With {.Kensabi = New Date(2024, m, 1), .KensashiSave = New String("1"c, 50),
                    .ShikanBurashi = New String("0"c, 26) & "07" & New String("0"c, 12) & If(m Mod 2 = 0, "08", "00") & New String("0"c, 58)}
                For r = 1 To 5
                    pj.PlaqueSave(r) = New String("0"c, 50)
                Next
                List.Add(pj)
            Next
            ' Printed for the April exam: the other boxes take the three exams before it, newest first
            ' (March, February, January), not May's.
            Dim Boxes = {New PictureRectange(20, 20, 270, 390), New PictureRectange(300, 20, 270, 390), New PictureRectange(20, 430, 270, 390), New PictureRectange(300, 430, 270, 390)}
            Dim MP As New MakePDF(gr, New BaseSettingInfo With {.ColorInfo = New ColorItem}) With {.KI = New KanjyaItem With {.KaruteNo = "5"},
                .Pla1 = List(3), .PlaqueMode = True, .PlaqueList = List, .ShikanBurashiData = Brush,
                .PP = New PPPrint With {.ShikanBurashiMode = True, .Plaque1 = Boxes(0), .Plaque2 = Boxes(1), .Plaque3 = Boxes(2), .Plaque4 = Boxes(3)}}
            MP.Filename = Path.Combine(base.Folder, "plaque.pdf")
            Assert.True(MP.MakePDF(""), MP.LastError)
            Dim Lime = Function(r As Integer, g As Integer, b As Integer) r < 90 And g > 200 And b < 90
            Dim Blue = Function(r As Integer, g As Integer, b As Integer) r < 90 And g < 90 And b > 200
            For i = 0 To 3
                Dim box = Boxes(i)
                Assert.True(Count(MP.Filename, box.X, box.Y, box.W, box.H, Lime) > 5)
                Assert.Equal(i Mod 2 = 0, Count(MP.Filename, box.X, box.Y, box.W, box.H, Blue) > 5)
            Next
        End Using
    End Sub
End Class
