Imports System.IO
Imports Docnet.Core
Imports Docnet.Core.Models
Imports O2S.Components.PDF4NET
Imports Xunit

''' <summary>The letter window's work that runs without WPF: its templates, the filled page and the save.</summary>
Public Class PamphletFileTests
    Inherits TestBase

    Private ReadOnly Letter As String = Path.Combine(Folder, "Master", "Letter")
    Private ReadOnly gr As GlobalRegistry
    Private ReadOnly Pam As PamphletFile

    Public Sub New()
        Directory.CreateDirectory(Letter)
        gr = New GlobalRegistry(False, True, False, False)
        Pam = New PamphletFile(gr, gr.BS)
    End Sub

    ''' <summary>A template of the given fields (format, top) on a blank A4 page, with its thumbnail.</summary>
    Private Function Template(Name As String, SortNo As Integer, ParamArray Fields As String()) As PamphletPrint
        Dim d As New PDFDocument
        d.Pages.Add(New PDFPage)
        d.Save(Path.Combine(Letter, Name & ".pdf"))
        File.WriteAllText(Path.Combine(Letter, Name & ".jpg"), "")
        Dim PP As New PamphletPrint With {.Meisyo = Name, .SortNo = SortNo, .Others = New List(Of BikoPositionItem)}
        For i = 0 To Fields.Length - 1
            PP.Others.Add(New BikoPositionItem With {.StringFormat = Fields(i), .FontFamily = "IPAGothic", .FontSize = 12, .Print = New PictureRectange(50, 50 + i * 40, 400, 30)})
        Next
        GlobalRegistry.NXmlClass.SaveXmlClass(Path.Combine(Letter, Name & ".xml"), PP, GetType(PamphletPrint))
        Return PamphletFile.Templates(Letter).First(Function(t) t.Meisyo = Name)
    End Function

    Private Shared Function PageText(Pdf As String) As String
        Using doc = DocLib.Instance.GetDocReader(File.ReadAllBytes(Pdf), New PageDimensions(1.0)), p = doc.GetPageReader(0)
            Return p.GetText()
        End Using
    End Function

    <Fact>
    Public Sub TemplatesAreListedBySortNoWhereTheirThumbnailIs()
        Template("お知らせ", 2)
        Template("初診", 1)
        GlobalRegistry.NXmlClass.SaveXmlClass(Path.Combine(Letter, "no-thumbnail.xml"), New PamphletPrint With {.Meisyo = "x"}, GetType(PamphletPrint))

        Dim L = PamphletFile.Templates(Letter)
        Assert.Equal({"初診", "お知らせ"}, L.Select(Function(t) t.Meisyo))
        Assert.Equal(Path.Combine(Letter, "初診.pdf"), L(0).PDFPath)
        Assert.Empty(PamphletFile.Templates(Path.Combine(Folder, "Master", "Pamphlet1")))
    End Sub

    <Fact>
    Public Sub APreviewFillsTheTemplatesPlaceholders()
        Assert.True(gr.SetIinInfo(New IINInfo With {.Name = "さくら歯科", .TEL = "03-1234-5678", .YukoKigen = #2020/01/01#}))
        Dim PP = Template("初診", 1, "#KNO# #KMEI#", "#IMEI# TEL #ITEL#", "#DATE#", "#TITLE#：#TITLE1#")
        Pam.KI = New KanjyaItem With {.KaruteNo = "12", .KanjyaMei = "山田 花子"}
        Pam.Keisyo = "様"
        Pam.DateText = "2024/05/01"
        Pam.Title = "検診のご案内"
        Pam.T1Title = "定期検診"

        Dim pdf = Pam.MakePDF(PP, Path.Combine(Folder, "Pamphlet"))

        Assert.Equal(Path.Combine(Folder, "Pamphlet"), Path.GetDirectoryName(pdf))
        Dim text = PageText(pdf)
        For Each line In {"12 山田 花子様", "さくら歯科 TEL 03-1234-5678", "2024/05/01", "検診のご案内：定期検診"}
            Assert.Contains(line, text)
        Next
    End Sub

    <Fact>
    Public Sub FieldsAreDroppedWhereTheNameOrDateIsNotToBePrinted()
        Dim II As New IINInfo With {.Name = "さくら歯科"}
        Assert.Equal(" 様", Pam.FillText("#KNO# #KMEI#様", II))
        Pam.KI = New KanjyaItem With {.KaruteNo = "12", .KanjyaMei = "山田"}
        Pam.NoKanjya = True
        Assert.Equal("", Pam.FillText("#KMEI# #IMEI#", II))
        Assert.Equal("", Pam.FillText("作成日 #DATE#", II))
        gr.BS.PamphletSakuseibi = True
        Pam.DateText = "2024/05/01"
        Assert.Equal("", Pam.FillText("#TODAY#", II))
        Assert.Equal("さくら歯科", Pam.FillText("#IMEI#", II))
    End Sub

    <Fact>
    Public Sub ATemplateIsCopiedRenamedAndDeletedWithItsFiles()
        Dim PP = Template("初診", 1)
        File.WriteAllText(Path.Combine(Letter, "初診-1.xml"), "")
        File.WriteAllText(Path.Combine(Letter, "初診.docx"), "docx")

        PamphletFile.CopyTemplate(PP)
        Assert.Equal("docx", File.ReadAllText(Path.Combine(Letter, "初診-2.docx")))
        Assert.True(File.Exists(Path.Combine(Letter, "初診-2.pdf")))

        Dim Copy = PamphletFile.Templates(Letter).First(Function(t) t.FileName.EndsWith("初診-2.xml"))
        PamphletFile.RenameTemplate(Copy, "再診")
        Assert.Equal({"再診", "初診"}, PamphletFile.Templates(Letter).Select(Function(t) t.Meisyo).OrderBy(Function(m) m, StringComparer.Ordinal))

        PamphletFile.DeleteTemplate(PP)
        Assert.Equal({"初診-1.xml", "初診-2.docx", "初診-2.jpg", "初診-2.pdf", "初診-2.xml"}, Directory.GetFiles(Letter).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f, StringComparer.Ordinal))
    End Sub

    <Fact>
    Public Sub SavingPutsThePdfItsJpegAndItsRecordInThePatientsPdfFolder()
        Pam.KI = New KanjyaItem With {.KaruteNo = "12", .KanjyaMei = "山田 花子"}
        Dim pdf = Pam.MakePDF(Template("初診", 1), Path.Combine(Folder, "Pamphlet"))

        Dim x1 = Pam.Save(pdf)

        Dim PdfFolder = Path.Combine(Folder, "12", "PDF")
        Dim name = Path.GetFileNameWithoutExtension(pdf)
        Assert.Equal(Path.Combine(PdfFolder, name & ".xml"), x1.Replace("\", "/"))
        Assert.Equal(File.ReadAllBytes(pdf), File.ReadAllBytes(Path.Combine(PdfFolder, name & ".pdf")))
        Using jpg = System.Drawing.Image.FromFile(Path.Combine(PdfFolder, name & ".jpg"))
            Assert.Equal(500, jpg.Height)
        End Using
        Dim II As ImageInfomation = GlobalRegistry.NXmlClass.LoadXmlClass(x1, GetType(ImageInfomation))
        Assert.Equal({ExeIDEnum.Letter, CObj(ImageTypeEnum.PDF), "12", name & ".pdf", Today}, {II.ExeID, CObj(II.ImageType), II.KNo, II.SourceFile, II.ImageDate})
    End Sub

    <Fact>
    Public Sub OnCloseDEIsToldOfEachSavedRecord()
        Assert.Equal("/r /k 12", PamphletFile.DEArguments("12", New List(Of String)))
        Assert.Equal("/r /k 12 /x ""C:\d\12\PDF\a.xml"" /x ""C:\d\12\PDF\b.xml""", PamphletFile.DEArguments("12", New List(Of String) From {"C:\d\12\PDF\a.xml", "C:\d\12\PDF\b.xml"}))
    End Sub
End Class
