Imports System.Drawing.Imaging
Imports System.IO
Imports System.Reflection
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' Each job is run on the window as a user runs it: the old data folder (OldData) in tNDF, the
''' button clicked, its message boxes answered (No to opening the error log) and kept.
''' </summary>
Public Class ConvertTests
    Implements IDisposable

    Private ReadOnly Base As New TestBase()
    Private ReadOnly Old As String = Path.Combine(Base.Folder, "NDF")
    Private ReadOnly Seen As New List(Of String)
    Private ReadOnly Main As New FrmMain

    Public Sub New()
        OldData.Make(Old)
        Using k As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Cyvinex\DE")
            ' MDB.exe, the old system's program that each job runs first, is the stand-in beside the tests.
            k.SetValue("InstallDir", AppDomain.CurrentDomain.BaseDirectory)
        End Using
        Registry.LocalMachine.CreateSubKey("Software\Cyvinex\DE\Convert").SetValue("PICTURE_PREPARE", 1)
        Main.Show()
        Main.tNDF.Text = Old
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Main.Dispose()
        Base.Dispose()
    End Sub

    Private Sub Click(b As Button)
        Using t As New Timer With {.Interval = 50}
            AddHandler t.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(o) o IsNot Main AndAlso o.Visible).ToList
                                       Seen.Add(CStr(f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                                       f.Controls.OfType(Of Button).First(Function(o) o.Text = "No" OrElse o.Text = "OK").PerformClick()
                                   Next
                               End Sub
            t.Start()
            b.PerformClick()
        End Using
    End Sub

    Private Function Load(Of T)(ParamArray Names As String()) As T
        Return DirectCast(GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(Base.Folder, Path.Combine(Names)), GetType(T)), T)
    End Function

    Private Function Names(ParamArray File As String()) As String()
        Return Load(Of List(Of BikoMasterItem))(File).Select(Function(b) b.Meisyo).ToArray
    End Function

    Private Function Log() As String
        Return String.Concat(Directory.GetFiles(Path.Combine(Base.Folder, "LOG", "CONVERT")).Select(AddressOf File.ReadAllText))
    End Function

    ''' <summary>Adds to a table of the old data a copy of its first row, changed as Change says.</summary>
    Private Sub AddRow(Mdb As String, Table As String, Change As Action(Of DataRow))
        Using ds As New DataSet
            ds.ReadXml(Path.Combine(Old, Mdb))
            Dim r As DataRow = ds.Tables(Table).NewRow
            r.ItemArray = ds.Tables(Table).Rows(0).ItemArray
            Change(r)
            ds.Tables(Table).Rows.Add(r)
            ds.WriteXml(Path.Combine(Old, Mdb), XmlWriteMode.WriteSchema)
        End Using
    End Sub

    <Fact>
    Public Sub StaffAndPatientsAreImportedBeforeAJob()
        Click(Main.CmdLetter)
        Dim KI As KanjyaItem = Load(Of KanjyaItem)("101", "KI101.xml")
        Assert.Equal({"山田 太郎", "ヤマダ　タロウ", "歯科 一郎", "衛生 花子", "佐藤 花子", "102"}, {KI.KanjyaMei, KI.Furigana, KI.TantoIshi, KI.TantoEiseishi, KI.Syokaisya, KI.SyokaisyaKarute})
        Assert.Equal(3, KI.Monshin.HaburashiJikan)
        Assert.True(KI.TonyobyoFlg)
        Assert.Equal("サトウ　ハナコ", Load(Of KanjyaItem)("102", "KI102.xml").Furigana)
        Assert.Contains("カルテ番号：A-3は、数値でない為コンバートできません", Log())
        Dim BS As BaseSettingInfo = Load(Of BaseSettingInfo)("BS.xml")
        Assert.Equal({"Dr 歯科 一郎", "Dh 衛生 花子"}, BS.Tantosya.Select(Function(t) t.Kbn.ToString & " " & t.Meisyo))
        Assert.Equal({"和食"}, Names("Master", "MonshinS1.xml"))
        Assert.Contains("データコンバートが終了しました", Seen)
    End Sub

    <Fact>
    Public Sub OnePickedPatientIsConvertedWithItsStaffNames()
        Main.tKarute.Text = "101"
        Click(Main.CmdKanjya)
        Assert.Equal("山田 太郎", Main.tName.Text)
        Click(Main.CmdPlaque)
        Dim PL As PlaqueItem = Load(Of PlaqueItem)("101", "Clinical", "PLAQUE20150601.xml")
        Assert.Equal({"歯科 一郎", "衛生 花子"}, {PL.TantoIshi, PL.TantoEiseishi})
        Assert.False(File.Exists(Path.Combine(Base.Folder, "Master", "PlaqueBiko.xml")))
    End Sub

    <Fact>
    Public Sub PatientCheckLogsChartNumbersThatCannotBeConvertedAndWritesNothing()
        Click(Main.CmdKanjyaCheck)
        Assert.Equal("鈴木 次郎(カルテ番号：A-3)は、カルテ番号がコンバートできる形式ではありません", Log().Trim)
        Assert.Equal({"患者チェックが終了しました", "エラーが発生しています。ログファイルを開きますか"}, Seen)
        Assert.False(Directory.Exists(Path.Combine(Base.Folder, "101")))
    End Sub

    <Fact>
    Public Sub PreparationMakesJpegsOfOldPhotosAndSetsTheFlag()
        Registry.LocalMachine.CreateSubKey("Software\Cyvinex\DE\Convert").DeleteValue("PICTURE_PREPARE")
        Click(Main.CmdPicture)
        Assert.Equal("先に事前準備を行ってください" & vbNewLine & "写真管理のデータ量によって一晩掛かることもあります。", Seen.Single)
        OldData.Picture(Path.Combine(Old, "DATA", "10", "000002.jpg"), ImageFormat.Png)
        Click(Main.CmdPrepare)
        Using Png As Image = Image.FromFile(Path.Combine(Old, "DATA", "10", "000002.jpg")), Face As Image = Image.FromFile(Path.Combine(Old, "FACE", "10.tif"))
            Assert.Equal({ImageFormat.Jpeg.Guid, ImageFormat.Jpeg.Guid}, {Png.RawFormat.Guid, Face.RawFormat.Guid})
        End Using
        Assert.Equal(1, Registry.LocalMachine.OpenSubKey("Software\Cyvinex\DE\Convert").GetValue("PICTURE_PREPARE"))
        Assert.Equal("事前準備が終了しました", Seen.Last)
    End Sub

    <Fact>
    Public Sub PatientCategoriesGoToTheMasterAndThePatients()
        Click(Main.CmdKanjyaKbn)
        Assert.Equal({"自費"}, Names("Master", "KanjyaKbn.xml"))
        Assert.Equal({"自費"}, Load(Of KanjyaItem)("101", "KI101.xml").KanjyaKbn)
    End Sub

    <Fact>
    Public Sub PlaqueRecordsAndMastersAreWritten()
        Click(Main.CmdPlaque)
        Dim PL As PlaqueItem = Load(Of PlaqueItem)("101", "Clinical", "PLAQUE20150601.xml")
        Assert.Equal({"OLeary", "25", "11111111112211111111211111111111111111111111111111"}, {PL.PMode.ToString, CStr(PL.Pcr), PL.KensashiSave})
        Assert.Equal({"要注意"}, Names("Master", "PlaqueBiko.xml"))
        Assert.Equal({"歯間"}, Names("Master", "PlaqueShido.xml"))
        Assert.Equal(OldData.Visit, File.GetLastWriteTime(Path.Combine(Base.Folder, "101", "Clinical", "PLAQUE20150601.xml")))
    End Sub

    <Fact>
    Public Sub PocketRecordsCountTheDeepSites()
        Click(Main.CmdPocket)
        Dim PO As PocketItem = Load(Of PocketItem)("101", "Clinical", "POCKET20150601.xml")
        Assert.Equal({"Mode1", "PocketBloodHa", "衛生 花子"}, {PO.PMode.ToString, PO.BMode.ToString, PO.TantoEiseishi})
        Assert.Equal({32, 2, 6, 1, 3, 1, 3}, {PO.AllCount, PO.Count4, PO.PI4, PO.Count7, PO.PI7, PO.Countb, PO.BOP})
        Assert.Equal("標準", Load(Of PocketSokuteijyunInfo)("Master", "PocketSokuteijyun.xml").Item.Single.Meisyo)
    End Sub

    <Fact>
    Public Sub OralChartsTakeTheirDiagnosesFromTheMaster()
        Click(Main.CmdKoku)
        Dim KM As KokuMaster = Load(Of KokuMaster)("Master", "Koku.xml")
        Assert.Equal({"う蝕1度", "11", "Red", "16"}, {KM.Items.Single.Meisyo, KM.Items.Single.OldID, KM.Items.Single.Color, CStr(KM.Items.Single.Width)})
        Dim KO As KokuItem = Load(Of KokuItem)("101", "Clinical", "KOKU20150601.xml")
        Assert.Equal(KM.Items.Single.ID, KO.Main(16).C)
        Assert.Equal({"冷水痛", "歯科 一郎"}, {KO.Syuso, KO.TantoIshi})
        Assert.Equal({"冷水痛", "咬合痛"}, Names("Master", "KokuSyuso.xml"))
    End Sub

    <Fact>
    Public Sub QuotationsAreSplitIntoNetAndTax()
        Click(Main.CmdQuotation)
        Dim QD As QuotationDataItem = Load(Of QuotationDataItem)("101", "Clinical", "QUOTATION201506015.xml")
        Assert.Equal({100000L, 10000L, 109000L}, {QD.Syokei, QD.Syohizei, QD.Gokei})
        Assert.Equal("セラミック", QD.QI.Single.Meisyo)
        Assert.Equal("その他", Load(Of List(Of QuotationMasterItem))("Master", "QuotationMaster.xml").Single.Kbn)
        Assert.Contains("達人プラスVersion6は、外税計算になっていますので、" & Environment.NewLine & "必ずマスタを確認して下さい", Seen)
    End Sub

    <Fact>
    Public Sub RiskItemsReadingsAndScoresAreWritten()
        Click(Main.CmdRisk)
        Dim RM As RCMaster = Load(Of RCMaster)("Master", "RCMaster.xml")
        Assert.Equal({"年齢", "プラーク"}, RM.Items.Take(2).Select(Function(i) i.Meisyo))
        Assert.Equal({"Nenrei", "PCR"}, RM.Items.Take(2).Select(Function(i) CType(i.Relation, RCMasterItem.RelationEnum).ToString))
        Assert.Equal({29.5, 99.0}, RM.Items(0).SubItems.Take(2).Select(Function(s) CDbl(s.Max)))
        Dim RC As RCItem = Load(Of RCItem)("101", "Clinical", "RC20150601.xml")
        Assert.Equal({"年齢 35 成人", "プラーク 20 "}, RC.Items.Select(Function(i) i.Meisyo & " " & i.Value & " " & i.HyokaMeisyo))
        Assert.Equal("間食が多い", RC.Biko)
        Dim DI As DiagItem = Load(Of DiagItem)("101", "Clinical", "DIAG20150601.xml")
        Assert.Equal("00000000001111111010211111100011111110001111111000", DI.KensashiSave)
        Assert.Equal(2550, DI.Point)
        Assert.Equal(2, Load(Of BaseSettingInfo)("BS.xml").RCCount)
    End Sub

    <Fact>
    Public Sub EuroPerioImplantAndMemoRecordsGoToTheirPatient()
        Click(Main.CmdEuro)
        Dim EU As EuroItem = Load(Of EuroItem)("101", "Clinical", "EURO20150601.xml")
        Assert.Equal("00000000001200000000500000000000000000000000000000", EU.ShindanSave)
        Assert.Equal("動揺あり", EU.Biko.Single.Biko)
        Assert.False(Directory.Exists(Path.Combine(Base.Folder, "0")))
        Dim IM As ImpItem = Load(Of ImpItem)("101", "Clinical", "Implant.xml")
        Assert.Equal({"インプラントA", "Complete"}, {IM.Items.Single.Product, IM.Items.Single.Type.ToString})
        Assert.Equal("腫れ", Load(Of KarteItem)("101", "Clinical", "Karte.xml").Items.Single.Comment)
        Assert.Equal({"インプラントA"}, Names("Master", "ImpProduct.xml"))
        Assert.Equal({"4.0mm"}, Names("Master", "ImpDiameter.xml"))
    End Sub

    <Fact>
    Public Sub MasterRowsWithoutANameDoNotStopTheEuroConversion()
        AddRow("Sweden.mdb", "MEISYO_MASTER", Sub(r) r("MEISYO") = DBNull.Value)
        AddRow("Sweden.mdb", "MEMO_MASTER", Sub(r) r("MEMO_WORD") = DBNull.Value)
        Click(Main.CmdEuro)
        Assert.Equal({"インプラントA", ""}, Names("Master", "ImpProduct.xml"))
        Assert.Equal("腫れ", Load(Of KarteItem)("101", "Clinical", "Karte.xml").Items.Single.Comment)
    End Sub

    <Fact>
    Public Sub GeneralDataKeepsFractionsAndKnownPatients()
        Click(Main.CmdHanyo)
        Dim HD As HanyoData = Load(Of List(Of HanyoData))("Master", "HanyoData.xml").Single
        Assert.Equal({"101", "体重", "測定値", "62.5"}, {HD.KaruteNo, HD.BunruiMeisyo, HD.KomokuMeisyo, CStr(HD.Value)})
    End Sub

    <Fact>
    Public Sub APlaqueRecordWithoutInspectedTeethIsConverted()
        AddRow("PP.mdb", "PLAQUE", Sub(r)
                                       r("KENSASHI") = ""
                                       r("SHINRYOBI") = OldData.Visit.AddDays(1)
                                   End Sub)
        Click(Main.CmdPlaque)
        Assert.Equal("11111111112211111111211111111111111111111111111111", Load(Of PlaqueItem)("101", "Clinical", "PLAQUE20150602.xml").KensashiSave)
    End Sub

    <Fact>
    Public Sub APocketRecordWithNoCountedSiteHasNoPercentages()
        AddRow("PP.mdb", "POCKET", Sub(r)
                                       r("KENSASHI") = New String("1"c, 50)
                                       r("SHINRYOBI") = OldData.Visit.AddDays(1)
                                   End Sub)
        Click(Main.CmdPocket)
        Dim PO As PocketItem = Load(Of PocketItem)("101", "Clinical", "POCKET20150602.xml")
        Assert.Equal({0, 0, 0, 0}, {PO.AllCount, PO.PI4, PO.PI7, PO.BOP})
    End Sub

    <Fact>
    Public Sub GeneralDataSkipsTheItemsOfAVoidCategory()
        AddRow("OptionalData.mdb", "BUNRUI", Sub(r)
                                                 r("BID") = 2
                                                 r("MUKO_FLG") = 1
                                             End Sub)
        AddRow("OptionalData.mdb", "KOMOKU", Sub(r)
                                                 r("KID") = 2
                                                 r("BID") = 2
                                             End Sub)
        Click(Main.CmdHanyo)
        Assert.Equal("62.5", CStr(Load(Of List(Of HanyoData))("Master", "HanyoData.xml").Single.Value))
    End Sub

    <Fact>
    Public Sub MedicineMastersAreAddedToTheExistingOnes()
        Directory.CreateDirectory(Path.Combine(Base.Folder, "Master"))
        GlobalRegistry.NXmlClass.SaveXmlClass(Path.Combine(Base.Folder, "Master", "MedicineTitle.xml"), New List(Of BikoMasterItem) From {New BikoMasterItem With {.Meisyo = "既存"}}, GetType(List(Of BikoMasterItem)))
        Click(Main.CmdYakujyo)
        Assert.Equal({"既存", "お薬の説明"}, Names("Master", "MedicineTitle.xml"))
        Dim MI As MedicineMasterItem = Load(Of MedicineMaster)("Master", "MedicineMaster.xml").Items.Single
        Assert.Equal({"ロキソニン錠", "Naifuku", "毎食後", "Red"}, {MI.Meisyo, MI.Kbn.ToString, MI.Yoho, MI.Biko1Color})
        Assert.Equal({MI.ID}, Load(Of List(Of MedicineSet))("Master", "MedicineSet.xml").Single.Items)
        Assert.True(File.Exists(Path.Combine(Base.Folder, "Master", "Medicine", MI.ID & ".jpg")))
    End Sub

    <Fact>
    Public Sub PamphletAndPostcardTextsAreWritten()
        Click(Main.CmdPam)
        Click(Main.CmdLetter)
        Assert.Equal({"歯周病について"}, Names("Master", "PLTitle.xml"))
        Assert.Equal("3か月ごとに", Load(Of List(Of BikoMasterItem))("Master", "PamphletBiko.xml").Single.Biko)
        Assert.Equal("おめでとうございます", Load(Of List(Of BikoMasterItem))("Master", "LetterBiko.xml").Single.Biko)
    End Sub

    <Fact>
    Public Sub PhotosFacesAndCasesAreCopiedWithTheirRecords()
        Main.ChkThum.Checked = True
        Click(Main.CmdPicture)
        Click(Main.CmdPicture)
        Dim OralT As String = Path.Combine(Base.Folder, "101", "OralT")
        Dim II As ImageInfomation = Load(Of ImageInfomation)("101", "OralT", "000001.xml")
        Assert.Equal({"IntraOral", "術前", "要確認", "1"}, {II.ImageType.ToString, II.Biko, II.Fusen.Single, II.D(16)})
        Using Big As Image = Image.FromFile(Path.Combine(OralT, "000001.jpg")), Thumb As Image = Image.FromFile(Path.Combine(OralT, "Thumbnail", "000001.jpg")), Thumb500 As Image = Image.FromFile(Path.Combine(OralT, "Thumbnail500", "000001.jpg"))
            Assert.Equal({64, 64, 64}, {Big.Width, Thumb.Width, Thumb500.Width})
        End Using
        Assert.True(File.Exists(Path.Combine(Base.Folder, "101", "face.jpg")))
        Assert.Equal("叢生", Load(Of Syorei)("Master", "Syorei.xml").Items.Single.Meisyo)
        Assert.Equal({"１", "２"}, Names("Master", "PictureBiko.xml"))
    End Sub

    <Fact>
    Public Sub EverythingIsConvertedInOneGo()
        Click(Main.CmdAll)
        For Each f As String In {"KanjyaKbn", "PlaqueBiko", "PocketBiko", "Koku", "QuotationMaster", "RCMaster", "ImpProduct", "HanyoData", "MedicineMaster", "PLTitle", "LetterBiko", "Syorei"}
            Assert.True(File.Exists(Path.Combine(Base.Folder, "Master", f & ".xml")), f)
        Next
        Assert.Equal(9, Directory.GetFiles(Path.Combine(Base.Folder, "101", "Clinical")).Length)
        Assert.True(File.Exists(Path.Combine(Base.Folder, "101", "OralT", "000001.jpg")))
    End Sub

    <Fact>
    Public Sub AMissingPatientDatabaseIsReportedAsAnError()
        File.Delete(Path.Combine(Old, "Kanjya.mdb"))
        Click(Main.CmdKanjyaCheck)
        Click(Main.CmdPlaque)
        Assert.Equal(2, Seen.Where(Function(s) s = "エラーが発生しています。ログファイルを開きますか").Count)
        Assert.Contains("患者データ(Kanjya.mdb)を開けませんでした", Log())
    End Sub

    <Fact>
    Public Sub APhotoGetsItsTagOfTwoDigits()
        AddRow("Data.mdb", "KOMOKU", Sub(r)
                                         r("KANRI_ID") = 12
                                         r("MEISYO") = "経過観察"
                                     End Sub)
        AddRow("Data.mdb", "PICTURE", Sub(r)
                                          r("PICTURE") = 2
                                          r("KOMOKU") = "2,12"
                                      End Sub)
        OldData.Picture(Path.Combine(Old, "DATA", "10", "000002.jpg"), ImageFormat.Jpeg)
        Click(Main.CmdPicture)
        Assert.Equal({"要確認", "経過観察"}, Load(Of ImageInfomation)("101", "OralT", "000002.xml").Fusen)
    End Sub

    <Fact>
    Public Sub FractionalNumbersAreReadWhole()
        Using t As New DataTable
            t.Columns.Add("D", GetType(Double))
            t.Columns.Add("M", GetType(Decimal))
            Dim r As New NDBGet(t.Rows.Add(12.5, 12.5D))
            Assert.Equal(12.5, r.SetDouble("D"))
            Assert.Equal(12.5D, r.SetDecimal("M"))
        End Using
    End Sub
End Class
