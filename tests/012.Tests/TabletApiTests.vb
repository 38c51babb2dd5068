Imports System.Drawing
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Web.Http
Imports Cyvinex.ModelClass
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' The tablet's calls, sent as JSON through the site's own routes (WebApiConfig) to an in-memory server.
''' </summary>
Public Class TabletApiTests
    Implements IDisposable

    Private ReadOnly Base As New TestBase()
    Private ReadOnly Client As HttpClient

    Public Sub New()
        Dim Config As New HttpConfiguration
        WebApiConfig.Register(Config)
        Client = New HttpClient(New HttpServer(Config))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Client.Dispose()
        Base.Dispose()
    End Sub

    Private Function Post(Api As String, ld As RequesutData) As ReturnData
        Dim Response As HttpResponseMessage = Client.PostAsJsonAsync("http://localhost/api/" & Api, ld).Result
        Assert.Equal(HttpStatusCode.OK, Response.StatusCode)
        Return Response.Content.ReadAsAsync(Of ReturnData)().Result
    End Function

    Private Function PatientFile(ParamArray Parts() As String) As String
        Return Path.Combine(Base.Folder, Path.Combine(Parts))
    End Function

    <Fact>
    Public Sub ConnectRefusesWithoutALicenceAndWithAWrongApiLicence()
        Assert.False(Client.GetAsync("http://localhost/api/connect").Result.Content.ReadAsAsync(Of ReturnData)().Result.ReturnBool)
        Assert.False(Post("connect", New RequesutData).ReturnBool)

        Dim gr As New GlobalRegistry(False, True)
        Assert.True(gr.SetIinInfo(New IINInfo With {.PID = "011234567890", .YukoKigen = Today.AddYears(1)}))
        Registry.LocalMachine.CreateSubKey("Software\Cyvinex\DE").SetValue("API_LICENSE", "0123456789ABCDEF")
        Assert.False(Post("connect", New RequesutData).ReturnBool)
    End Sub

    <Fact>
    Public Sub SettingsAndMastersAreRead()
        Directory.CreateDirectory(PatientFile("Master"))
        GlobalRegistry.NXmlClass.SaveXmlClass(PatientFile("Master", "PocketBiko.xml"), New List(Of BikoMasterItem) From {New BikoMasterItem With {.Meisyo = "出血"}}, GetType(List(Of BikoMasterItem)))
        File.WriteAllText(PatientFile("Master", "PicEditText.txt"), "う蝕")

        Assert.NotNull(Post("setting", New RequesutData).BS)
        Assert.Equal("出血", Assert.Single(Post("biko", New RequesutData With {.Kbn = "Pocket"}).BikoList).Meisyo)
        Assert.Null(Post("biko", New RequesutData With {.Kbn = "Plaque"}).BikoList)
        Assert.Equal("う蝕", Post("picedittext", New RequesutData).PicEditText)
    End Sub

    <Fact>
    Public Sub PatientIsSavedAndRead()
        Assert.True(Post("setkanjya", New RequesutData With {.Kanjya = New KanjyaItem With {.KaruteNo = "7", .KanjyaMei = "山田 花子", .Sex = 2}}).ReturnBool)
        Assert.True(File.Exists(PatientFile("7", "KI7.xml")))

        Dim KI As KanjyaItem = Post("kanjya", New RequesutData With {.PatientNo = "7"}).Kanjya
        Assert.Equal("山田 花子", KI.KanjyaMei)
        Assert.Equal("女性", KI.SexName)
    End Sub

    <Fact>
    Public Sub PlaqueIsSavedWithItsPrintRequestListedAndReadByDate()
        For Each d As Date In {#12/1/2026#, #12/8/2026#}
            Assert.True(Post("setplaque", New RequesutData With {.PrintFlg = True, .Pla = New PlaqueItem With {.KNo = "7", .Kensabi = d, .Pcr = d.Day}}).ReturnBool)
        Next
        Assert.Equal("Print", File.ReadAllText(PatientFile("TPMobile", "Plaque20261201_7.txt")))
        Assert.Contains("20261208のデータを保存しました", File.ReadAllText(Directory.GetFiles(PatientFile("LOG"), "*.txt", SearchOption.AllDirectories).Single))

        Assert.Equal({#12/1/2026#, #12/8/2026#}, Post("plaquedate", New RequesutData With {.PatientNo = "7"}).SaveDateList.OrderBy(Function(c) c))
        Assert.Equal(8, Post("plaque", New RequesutData With {.PatientNo = "7", .Shinryobi = #12/8/2026#}).Pla.Pcr)
        Assert.Null(Post("plaque", New RequesutData With {.PatientNo = "7", .Shinryobi = #12/5/2026#}).Pla)
        Assert.Equal(1, Post("plaque", New RequesutData With {.PatientNo = "7", .Shinryobi = #12/5/2026#, .CyokinFlg = True}).Pla.Pcr)
    End Sub

    <Fact>
    Public Sub PocketIsReadOnlyInTheModeAsked()
        Assert.True(Post("setpocket", New RequesutData With {.Pok = New PocketItem With {.KNo = "7", .Kensabi = #12/1/2026#, .PMode = PocketModeEnum.Mode4, .BOP = 30}}).ReturnBool)

        Assert.Equal(30, Post("pocket", New RequesutData With {.PatientNo = "7", .Shinryobi = #12/1/2026#, .PMode = 4}).Pok.BOP)
        Assert.Null(Post("pocket", New RequesutData With {.PatientNo = "7", .Shinryobi = #12/1/2026#, .PMode = 6}).Pok)
        Assert.Equal(30, Post("pocket", New RequesutData With {.PatientNo = "7", .Shinryobi = #12/9/2026#, .PMode = 4, .CyokinFlg = True}).Pok.BOP)
        Assert.True(Post("setpocketprint", New RequesutData With {.Pok = New PocketItem With {.KNo = "7", .Kensabi = #12/1/2026#}}).ReturnBool)
        Assert.Equal("Print", File.ReadAllText(PatientFile("TPMobile", "Pocket20261201_7.txt")))
    End Sub

    <Fact>
    Public Sub KokuIsSavedUnderItsPatientAndFilesWrittenWithKNoStillLoad()
        Dim Main As New List(Of KokuSubItem)
        For i = 0 To 50
            Main.Add(New KokuSubItem)
        Next
        Assert.True(Post("setkoku", New RequesutData With {.Kok = New KokuItem With {.Kno = "7", .Shinryobi = #12/2/2026#, .Syuso = "痛み", .Main = Main}}).ReturnBool)
        Dim Saved As String = PatientFile("7", "Clinical", "KOKU20261202.xml")
        Assert.True(File.Exists(Saved))
        File.WriteAllText(PatientFile("7", "Clinical", "KOKU20261120.xml"), File.ReadAllText(Saved).Replace("<Kno>7</Kno>", "<KNo>7</KNo>").Replace("2026-12-02", "2026-11-20"))

        Assert.Equal(2, Post("kokudate", New RequesutData With {.PatientNo = "7"}).SaveDateList.Count)
        Dim Old As KokuItem = Post("koku", New RequesutData With {.PatientNo = "7", .Shinryobi = #11/20/2026#}).Kok
        Assert.Equal("7", Old.Kno)
        Assert.Equal("痛み", Post("koku", New RequesutData With {.PatientNo = "7", .CyokinFlg = True}).Kok.Syuso)
    End Sub

    <Fact>
    Public Sub ToothChartIsImportedFromTheLatestKoku()
        Dim Main As New List(Of KokuSubItem)
        For i = 0 To 50
            Main.Add(New KokuSubItem)
        Next
        Main(11) = New KokuSubItem With {.Mode = KokuItem.BlockModeEnum.Naifuku, .C = 5}
        Main(12) = New KokuSubItem With {.Mode = KokuItem.BlockModeEnum.Tonpuku, .Imp = 6}
        Main(21) = New KokuSubItem With {.Mode = KokuItem.BlockModeEnum.Syukan}
        GlobalRegistry.NXmlClass.SaveXmlClass(PatientFile("7", "Clinical", "KOKU20261202.xml"), New KokuItem With {.Kno = "7", .Shinryobi = #12/2/2026#, .Main = Main}, GetType(KokuItem))
        Dim KI As New KanjyaItem With {.KaruteNo = "7"}
        Assert.False(Post("kokuimport", New RequesutData With {.Kanjya = KI}).ReturnBool)

        Dim KM As New KokuMaster With {.Items = New List(Of KokuMasterItem) From {New KokuMasterItem With {.ID = 5, .ByokiKbn = 2}, New KokuMasterItem With {.ID = 6}}}
        GlobalRegistry.NXmlClass.SaveXmlClass(PatientFile("Master", "Koku.xml"), KM, GetType(KokuMaster))
        Dim Ret As ReturnData = Post("kokuimport", New RequesutData With {.Kanjya = KI})
        Assert.True(Ret.ReturnBool)
        Assert.Equal({3, 4, 1}, {Ret.Kanjya.Shishiki(11), Ret.Kanjya.Shishiki(12), Ret.Kanjya.Shishiki(13)})
        Assert.Equal(5, Ret.Kanjya.Shishiki(21))
    End Sub

    <Fact>
    Public Sub PhotoIsUploadedListedWithItsThumbnailFetchedAndAnnotated()
        Registry.LocalMachine.CreateSubKey("Software\Cyvinex\DE").SetValue("PICTURE_INDEX_FLG", 1)
        Dim Jpeg As Byte()
        Using bmp As New Bitmap(400, 300), ms As New MemoryStream
            bmp.Save(ms, Imaging.ImageFormat.Jpeg)
            Jpeg = ms.ToArray
        End Using
        Assert.True(Post("setimage2", New RequesutData With {.PatientNo = "7", .BASE64 = Convert.ToBase64String(Jpeg)}).ReturnBool)

        Dim Pic As ImageClassItem = Assert.Single(Post("piclist", New RequesutData With {.PatientNo = "7"}).PicList)
        Assert.Equal(PatientFile("7", "DE"), Path.GetDirectoryName(Pic.BaseJPG))
        Using Thumb As Image = Image.FromStream(New MemoryStream(Convert.FromBase64String(Pic.BASE64)))
            Assert.Equal(200, Thumb.Height)
        End Using
        Assert.Equal(Jpeg, Convert.FromBase64String(Post("getimage", New RequesutData With {.BaseJPG = Pic.BaseJPG}).BASE64))
        Assert.False(Post("getimage", New RequesutData With {.BaseJPG = "/etc/hosts"}).ReturnBool)

        Dim Line As New LineItem With {.A = 255, .R = 255, .StrokeWidth = 4, .LinePointItem = New List(Of PointF) From {New PointF(10, 10), New PointF(100, 100)}}
        Assert.True(Post("setimage", New RequesutData With {.PatientNo = "7", .BaseJPG = Pic.BaseJPG, .BaseXML = Pic.BaseXML, .BASE64 = "-", .LineList = New List(Of LineItem) From {Line}}).ReturnBool)
        Dim Copy As String = Path.ChangeExtension(Pic.BaseJPG, Nothing) & "-1.jpg"
        Using Annotated As New Bitmap(Copy)
            Assert.Equal(255, Annotated.GetPixel(50, 50).R)
        End Using
        Assert.Equal(2, Post("piclist", New RequesutData With {.PatientNo = "7"}).PicList.Count)
    End Sub

    <Fact>
    Public Sub TwoPhotosUploadedInOneSecondAreBothKept()
        Dim Jpeg As Byte()
        Using bmp As New Bitmap(40, 30), ms As New MemoryStream
            bmp.Save(ms, Imaging.ImageFormat.Jpeg)
            Jpeg = ms.ToArray
        End Using
        For i = 1 To 2
            Assert.True(Post("setimage2", New RequesutData With {.PatientNo = "7", .BASE64 = Convert.ToBase64String(Jpeg)}).ReturnBool)
        Next
        Assert.Equal(2, Directory.GetFiles(PatientFile("7", "DE"), "*.jpg").Length)
    End Sub

    <Fact>
    Public Sub AStrokeFromTheImageOriginIsDrawn()
        Directory.CreateDirectory(PatientFile("7", "DE"))
        Using bmp As New Bitmap(400, 300)
            bmp.Save(PatientFile("7", "DE", "A.jpg"), Imaging.ImageFormat.Jpeg)
        End Using
        GlobalRegistry.NXmlClass.SaveXmlClass(PatientFile("7", "DE", "A.xml"), New ImageInfomation With {.KNo = "7"}, GetType(ImageInfomation))
        Dim Line As New LineItem With {.A = 255, .R = 255, .StrokeWidth = 4, .LinePointItem = New List(Of PointF) From {New PointF(0, 0), New PointF(100, 100)}}
        Assert.True(Post("setimage", New RequesutData With {.PatientNo = "7", .BaseJPG = PatientFile("7", "DE", "A.jpg"), .BaseXML = PatientFile("7", "DE", "A.xml"), .BASE64 = "-", .LineList = New List(Of LineItem) From {Line}}).ReturnBool)
        Using Annotated As New Bitmap(PatientFile("7", "DE", "A-1.jpg"))
            Assert.Equal(255, Annotated.GetPixel(50, 50).R)
        End Using
    End Sub

    <Fact>
    Public Sub AnImageOutsideTheDataFolderIsNotAnnotated()
        Dim Outside As String = Directory.CreateDirectory(Base.Folder & "-out").FullName
        Using bmp As New Bitmap(40, 30)
            bmp.Save(Path.Combine(Outside, "A.jpg"), Imaging.ImageFormat.Jpeg)
        End Using
        GlobalRegistry.NXmlClass.SaveXmlClass(Path.Combine(Outside, "A.xml"), New ImageInfomation With {.KNo = "7"}, GetType(ImageInfomation))
        Assert.False(Post("setimage", New RequesutData With {.PatientNo = "7", .BaseJPG = Path.Combine(Outside, "A.jpg"), .BaseXML = Path.Combine(Outside, "A.xml"), .BASE64 = "-"}).ReturnBool)
        Assert.False(File.Exists(Path.Combine(Outside, "A-1.jpg")))
        Directory.Delete(Outside, True)
    End Sub

    <Fact>
    Public Sub VideoArrivesInChunksAndIsStoredWithItsRecord()
        Dim Token As String = Client.GetAsync("http://localhost/api/videofile").Result.Content.ReadAsAsync(Of String)().Result
        Dim Chunks As Byte()() = {New Byte() {1, 2, 3}, New Byte() {4, 5}}
        For No = 1 To Chunks.Length
            Dim Url As String = String.Format("http://localhost/api/videofile?Token={0}&No={1}&KaruteNo=7&Finish={2}&Base64={3}&Satsueibi=2026-12-01",
                                              Token, No, No = Chunks.Length, Uri.EscapeDataString(Convert.ToBase64String(Chunks(No - 1))))
            Assert.True(Client.PostAsync(Url, New StringContent("")).Result.Content.ReadAsAsync(Of Boolean)().Result)
        Next
        Assert.Equal({1, 2, 3, 4, 5}, File.ReadAllBytes(PatientFile("7", "Video", Token & ".mp4")).Select(Function(b) CInt(b)))
        Dim Info = CType(GlobalRegistry.NXmlClass.LoadXmlClass(PatientFile("7", "Video", Token & ".xml"), GetType(ImageInfomation)), ImageInfomation)
        Assert.Equal(ImageTypeEnum.Video, Info.ImageType)
        Assert.Equal("7", Info.KNo)
    End Sub
End Class
