Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports Xunit

''' <summary>The karte note's logic that runs without WPF: its page files, backups, lock and search.</summary>
Public Class KarteNoteTests
    Inherits TestBase

    Private ReadOnly Clinical As String = Path.Combine(Folder, "12", "Clinical")

    Public Sub New()
        Directory.CreateDirectory(Clinical)
    End Sub

    Private Sub SavePage(No As Integer, Name As String, Torokubi As Date)
        GlobalRegistry.NXmlClass.SaveXmlClass(Path.Combine(Clinical, "KN" & No & ".xml"), New KNItem With {.No = No, .Name = Name, .Torokubi = Torokubi}, GetType(KNItem))
    End Sub

    <Fact>
    Public Sub OpeningANoteLocksItAndListsItsPagesNewestFirst()
        SavePage(1, "初診", #2023/01/05#)
        SavePage(2, "再診", #2024/03/01#)
        SavePage(10, "古い", #2022/12/24#)
        File.Copy(Path.Combine(Clinical, "KN2.xml"), Path.Combine(Clinical, "KN2_1.xml"))
        File.WriteAllText(Path.Combine(Clinical, "KN5.xml"), "<KNItem")

        KNFile.Lock(Clinical)

        Assert.Equal(Environment.MachineName, File.ReadAllText(Path.Combine(Clinical, "KN.lock")).Trim)
        Dim KL = KNFile.Pages(Clinical)
        Assert.Equal({2, 1, 10}, KL.Select(Function(c) c.No))
        Assert.Equal("再診", KL(0).Name)
    End Sub

    <Fact>
    Public Sub SavingAPageKeepsFiveGenerationsOfItsStrokesAndRecord()
        Dim isf = Path.Combine(Clinical, "KN3.isf"), xml = Path.Combine(Clinical, "KN3.xml")
        For n = 1 To 7
            ' As DataSave: the strokes' generations move on, then the record saves with backups.
            KNFile.Backup(Clinical, "KN3", ".isf")
            File.WriteAllText(isf, "v" & n)
            Assert.True(GlobalRegistry.NXmlClass.SaveXmlClass(xml, New KNItem With {.No = 3, .Name = "v" & n}, GetType(KNItem), True))
        Next

        Assert.Equal("v7", File.ReadAllText(isf))
        For g = 1 To 5
            Assert.Equal("v" & 7 - g, File.ReadAllText(Path.Combine(Clinical, "KN3_" & g & ".isf")))
            Dim kni As KNItem = GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(Clinical, "KN3_" & g & ".xml"), GetType(KNItem))
            Assert.Equal("v" & 7 - g, kni.Name)
        Next
        Assert.Empty(Directory.GetFiles(Clinical, "KN3_6.*"))
    End Sub

    <Fact>
    Public Sub DeletingAPageRemovesItAndItsBackupsOnly()
        For Each n In {"KN1", "KN1_1", "KN1_5", "KN12", "KN12_1"}
            File.WriteAllText(Path.Combine(Clinical, n & ".isf"), "")
            File.WriteAllText(Path.Combine(Clinical, n & ".xml"), "")
        Next

        KNFile.Delete(Clinical, 1)

        Assert.Equal({"KN12.isf", "KN12.xml", "KN12_1.isf", "KN12_1.xml"}, Directory.GetFiles(Clinical).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f, StringComparer.Ordinal))
    End Sub

    ' A page as saved, with its texts and tooth-chart pictures.
    Private Shared Function Page(Name As String, Texts As String(), ParamArray Shishiki As String()) As KNItem
        Return New KNItem With {.Name = Name,
            .TextCollection = Texts.Select(Function(t) New KNTextItem With {.Text = t}).ToList,
            .ImageCollection = Shishiki.Select(Function(s) New KNImageItem With {.Shishiki = s}).ToList}
    End Function

    <Fact>
    Public Sub SearchFindsTextsWhateverTheirWidthCaseAndKana()
        Thread.CurrentThread.CurrentCulture = New CultureInfo("ja-JP")
        Dim KL As New List(Of KNItem) From {
            Page("初診", {"カリエス　ＡＢＣ処置", "歯石除去"}),
            Page("再診", {"右上のかりえす abc を経過観察、次回は再評価の予定"})}

        Dim h = KNSearch.Search(KL, "かりえす　ａｂｃ", New String(4) {})

        Assert.Equal({"(初診)" & vbCrLf & "カリエス　ＡＢＣ処置", "(再診)" & vbCrLf & "右上のかりえす abc を経過"}, h.Select(Function(r) r.Txt))
        Assert.Same(KL(1).TextCollection(0), h(1).kti)
    End Sub

    <Fact>
    Public Sub SearchFindsAToothCodeInItsQuadrantOncePerPicture()
        Thread.CurrentThread.CurrentCulture = New CultureInfo("ja-JP")
        ' Tooth 11 and 12 numbered, 23 circled (positions 11, 12 and 23 of the code).
        Dim code = New String("0"c, 50).ToCharArray
        code(10) = "1"c : code(11) = "1"c : code(22) = "2"c
        Dim KL As New List(Of KNItem) From {Page("歯式", {}, New String(code), New String("0"c, 50), "short")}
        Dim SS = New String(4) {}
        SS(1) = "１２" : SS(2) = "③" : SS(4) = "Ａ"

        Dim h = KNSearch.Search(KL, "", SS)

        Assert.Equal({"(歯式)右上顎１"}, h.Select(Function(r) r.Txt))
        Assert.Same(KL(0).ImageCollection(0), h(0).kii)
        SS(1) = "" : SS(2) = "３"
        Assert.Empty(KNSearch.Search(KL, "", SS))
        SS(2) = "③"
        Assert.Equal({"(歯式)左上顎③"}, KNSearch.Search(KL, "", SS).Select(Function(r) r.Txt))
    End Sub
End Class
