Imports System.Drawing
Imports System.IO
Imports System.Net
Imports Xunit

''' <summary>
''' TvmRelay's work that needs no window, against the TVM service stand-in on loopback (what its
''' window does with the answers is WPF, which Mono cannot run): the clinic's login, a patient's
''' registration, the 5-minute fetch of the patients' videos, and the printed sheet.
''' </summary>
Public Class TvmRelayTests
    Implements IDisposable

    Private ReadOnly Base As New TestBase(GlobalBase.PatientRoolEnum.K5)
    Private ReadOnly Server As HttpListener
    Private ReadOnly Tvm As TvmClient

    Public Sub New()
        Dim Free As New Sockets.TcpListener(IPAddress.Loopback, 0)
        Free.Start()
        Dim Url As String = "http://127.0.0.1:" & CType(Free.LocalEndpoint, IPEndPoint).Port & "/api/"
        Free.Stop()
        Dim Setting As String = Path.Combine(Base.Folder, "TvmServer.xml")
        File.WriteAllText(Setting, "<TvmSetting><Url>" & Url & "</Url><Folder>tvm</Folder><Clinic PID=""1234567890"" Pass=""TVM-1234"" CID=""101"" /></TvmSetting>")
        Server = TvmServer.Start(Setting)
        Tvm = New TvmClient(New GlobalRegistry(False, True, False, False))
        Tvm.Client.BaseAddress = New Uri(Url)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Close()
        Base.Dispose()
    End Sub

    Private Function Ask(Name As String, Optional Fill As Action(Of RequesutData) = Nothing) As ReturnData
        Dim rq As New RequesutData With {.PID = "1234567890", .Pass = "TVM-1234", .CID = 101}
        If Fill IsNot Nothing Then Fill(rq)
        Return Tvm.GetItem(Name, rq).Result
    End Function

    ''' <summary>A patient's recording as the phone app leaves it on the service: 1 s, 120×160.</summary>
    Private Function Upload(Karute As String) As String
        Dim Folder As String = Path.Combine(Base.Folder, "tvm", "101", Karute)
        Directory.CreateDirectory(Folder)
        Dim Mp4 As String = Path.Combine(Folder, "v1.mp4")
        Using p As Process = Process.Start(New ProcessStartInfo("ffmpeg", "-y -loglevel error -f lavfi -i testsrc=duration=1:size=120x160:rate=5 -c:v mpeg4 """ & Mp4 & """") With {.UseShellExecute = False})
            p.WaitForExit()
        End Using
        Return Mp4
    End Function

    <Fact>
    Public Sub TheClinicLogsInWithItsPidAndTvmCode()
        Assert.Equal(101, Ask("TPLogin").CID)
        ' A wrong code gives CID 0, which the window takes for a failed login.
        Dim Refused As ReturnData = Ask("TPLogin", Sub(rq) rq.Pass = "TVM-9999")
        Assert.Equal({0, 1}, {Refused.CID, Refused.HasError})
    End Sub

    <Fact>
    Public Sub APatientIsRegisteredCheckedAndDeleted()
        Assert.Equal(0, Ask("TPSend", Sub(rq)
                                          rq.KaruteNo = "123"
                                          rq.Tanjyobi = "1980/04/01"
                                          rq.SyosaiText = "毎朝撮ってください"
                                      End Sub).HasError)
        Dim Check As ReturnData = Ask("TPCheck", Sub(rq) rq.KaruteNo = "123")
        Assert.Equal({"1", "毎朝撮ってください", Today.ToString("yyyy/MM/dd")}, {CStr(Check.Int1), Check.Str1, Check.Str2})
        Ask("TPSend", Sub(rq)
                          rq.KaruteNo = "123"
                          rq.DeleteFlg = 1
                      End Sub)
        Assert.Equal(0, Ask("TPCheck", Sub(rq) rq.KaruteNo = "123").Int1)
    End Sub

    <Fact>
    Public Sub EachListedVideoIsSavedWithItsFilmStripRecordAndLogThenCompleted()
        GlobalRegistry.NXmlClass.SaveXmlClass(Path.Combine(Base.Folder, "00123", "KI00123.xml"), New KanjyaItem With {.KaruteNo = "00123", .KanjyaMei = "山田 花子"}, GetType(KanjyaItem))
        Dim Sent As String = Upload("123")
        Dim d As DataItem = Ask("TPGetList").DataList.Single

        Assert.Equal("山田 花子", Tvm.SaveVideo(d).Result.KanjyaMei)
        Dim Stem As String = Path.Combine(Base.Folder, "00123", "Video", "TVM" & d.TOROKUBI.ToString("yyyyMMddHHmmss"))
        Assert.Equal(File.ReadAllBytes(Sent), File.ReadAllBytes(Stem & ".mp4"))
        Dim II = DirectCast(GlobalRegistry.NXmlClass.LoadXmlClass(Stem & ".xml", GetType(ImageInfomation)), ImageInfomation)
        Assert.Equal({"00123", "v1", "TVM", "Video", Path.GetFileName(Stem) & ".mp4", "90"}, {II.KNo, II.ID, II.ExeID.ToString, II.ImageType.ToString, II.SourceFile, CStr(II.RotateAngle)})
        Using Strip As New Bitmap(Stem & ".jpg")
            ' A black band along the top edge, with a white sprocket hole in it.
            Assert.True(Strip.GetPixel(Strip.Width \ 2 + 4, 1).GetBrightness < 0.2)
            Assert.True(Strip.GetPixel(2, Strip.Height \ 20).GetBrightness > 0.8)
        End Using
        Dim Log As String = Path.Combine(Base.Folder, "LOG", Today.ToString("yyyyMMdd"), "TVM" & Today.ToString("yyyyMMdd") & ".txt")
        Assert.Contains(vbTab & "TVM" & vbTab & "00123" & vbTab & "山田 花子" & vbTab & "保存", File.ReadAllText(Log))

        Assert.Equal(0, Ask("TPComplete", Sub(rq)
                                              rq.SeddionId = d.SESSION_ID
                                              rq.VideoId = d.VIDEO_ID
                                          End Sub).HasError)
        Assert.Empty(Ask("TPGetList").DataList)
    End Sub

    <Fact>
    Public Sub AVideoForAKarteWithNoPatientIsNotSavedAndStaysListed()
        Upload("999")
        Dim d As DataItem = Ask("TPGetList").DataList.Single
        Assert.Null(Tvm.SaveVideo(d).Result)
        Assert.False(Directory.Exists(Path.Combine(Base.Folder, "00999", "Video")))
    End Sub

    <Fact>
    Public Sub ThePrintedSheetCarriesTheClinicIdKarteNumberAndText()
        Dim Pdf As String = Path.Combine(Base.Folder, "sheet.pdf")
        TvmSheet.MakePdf(Pdf, "101", 123, "山田 花子 女性", "登録日：2024/05/01", "毎朝撮ってください")
        Using doc = Docnet.Core.DocLib.Instance.GetDocReader(Pdf, New Docnet.Core.Models.PageDimensions(1))
            Using page = doc.GetPageReader(0)
                Dim Text As String = page.GetText()
                Assert.Contains("クリニックID：101", Text)
                Assert.Contains("カルテ番号：123", Text)
                Assert.Contains("毎朝撮ってください", Text)
            End Using
        End Using
    End Sub
End Class
