Imports System.IO
Imports System.Text
Imports Xunit

''' <summary>The data window's work that runs without WPF: its lock, search, save and CSV export.</summary>
Public Class HanyoFileTests
    Inherits TestBase

    Private ReadOnly Master As String = Path.Combine(Folder, "Master")
    Private ReadOnly Hanyo As HanyoFile

    Public Sub New()
        MyBase.New(GlobalBase.PatientRoolEnum.K5)
        Directory.CreateDirectory(Master)
        Hanyo = New HanyoFile(New GlobalRegistry(False, True, False, False))
    End Sub

    Private Shared Function Entry(KaruteNo As String, Komoku As String, Seteibi As Date, Optional Bunrui As String = "歯周") As HanyoData
        Return New HanyoData With {.KaruteNo = KaruteNo, .BunruiMeisyo = Bunrui, .KomokuMeisyo = Komoku, .Seteibi = Seteibi}
    End Function

    <Fact>
    Public Sub TheFirstWindowLocksTheDataAndALaterOneFindsItLocked()
        Assert.True(Hanyo.Lock())
        Assert.Equal("LOCK", File.ReadAllText(Path.Combine(Master, "HanyoData.lock")))
        Assert.False(Hanyo.Lock())
        NFil.FileDelete(Hanyo.LockFile)
        Assert.True(Hanyo.Lock())
    End Sub

    <Fact>
    Public Sub SearchFiltersByCategoryPatientItemsAndDatesNewestFirst()
        Dim hdLst As New List(Of HanyoData) From {
            Entry("12", "BOP", #2024/01/10#), Entry("00012", "PCR", #2024/03/01#), Entry("12", "BOP", #2024/05/20#),
            Entry("13", "BOP", #2024/02/01#), Entry("12", "BOP", #2024/02/02#, "う蝕")}
        Dim Dated As New HanyoBunrui With {.Meisyo = "歯周", .DateFlg = True}

        Dim hits = Hanyo.Search(hdLst, "00012", Dated, New List(Of String), "", "")
        Assert.Equal({#2024/05/20#, #2024/03/01#, #2024/01/10#}, hits.Select(Function(h) h.Seteibi))
        hits = Hanyo.Search(hdLst, Nothing, Dated, New List(Of String) From {"BOP"}, "2024/02/01", "2024/05/19")
        Assert.Equal({"13"}, hits.Select(Function(h) h.KaruteNo))
        ' A bound that is no date is not applied, and a category without dates takes none.
        Assert.Equal(3, Hanyo.Search(hdLst, Nothing, Dated, New List(Of String) From {"BOP"}, "2024/13/45", "").Count)
        Assert.Equal(4, Hanyo.Search(hdLst, Nothing, New HanyoBunrui With {.Meisyo = "歯周"}, New List(Of String), "2024/02/01", "2024/02/01").Count)
    End Sub

    <Fact>
    Public Sub SavingRewritesTheDataKeepsABackupAndLogs()
        Dim hdLst As New List(Of HanyoData) From {Entry("12", "BOP", #2024/01/10#)}
        Assert.True(Hanyo.Save(hdLst, "(保存)(カルテ番号：12)(項目名：BOP)"))
        hdLst(0).Value = -2.5
        hdLst.Add(Entry("13", "PCR", #2024/02/01#))
        Assert.True(Hanyo.Save(hdLst, "(削除)(カルテ番号：14)(項目名：PCR)"))

        Dim saved As List(Of HanyoData) = GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(Master, "HanyoData.xml"), GetType(List(Of HanyoData)))
        Assert.Equal({"12", "13"}, saved.Select(Function(h) h.KaruteNo))
        Assert.Equal(-2.5, saved(0).Value)
        Dim before As List(Of HanyoData) = GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(Master, "HanyoData_1.xml"), GetType(List(Of HanyoData)))
        Assert.Single(before)
        Dim log = File.ReadAllText(Directory.GetFiles(Path.Combine(Folder, "LOG", Today.ToString("yyyyMMdd")))(0))
        Assert.Contains(vbTab & "汎用データ" & vbTab & vbTab & vbTab & "(削除)(カルテ番号：14)(項目名：PCR)" & vbTab & "0", log)
    End Sub

    <Fact>
    Public Sub TheCsvIsShiftJisWithTheShownChartNumber()
        Dim csv = Path.Combine(Folder, "汎用データ.csv")
        Dim hd = Entry("12", "出血", #2024/01/10#)
        hd.Value = -1
        hd.Biko = "左" & vbCrLf & "右"
        Dim KI As New KanjyaItem With {.KanjyaMei = "山田 花子", .TantoIshi = "佐藤"}

        HanyoFile.WriteCsv(csv, HanyoFile.CsvHeader & Hanyo.CsvLine(hd, KI, False) & Hanyo.CsvLine(hd, Nothing, True))

        Dim lines = File.ReadAllText(csv, Encoding.GetEncoding(932)).Split({vbCrLf}, StringSplitOptions.None)
        Assert.Equal("カルテ番号,名前,担当医,担当衛生士,分類,項目,日付,値,備考", lines(0))
        Assert.Equal("""00012"",""山田 花子"",""佐藤"","""",""歯周"",""出血"","""",""-1"",""左 右""", lines(1))
        Assert.Equal("""00012"",,,,""歯周"",""出血"",""" & CStr(#2024/01/10#) & """,""-1"",""左 右""", lines(2))
    End Sub
End Class
