Imports System.IO
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' The capture window as it runs here: the LEADTOOLS capture stand-in finds no camera, and the
''' player opens videos made by Debian's ffmpeg.
''' </summary>
Public Class CaptureTests
    Implements IDisposable

    Private ReadOnly Base As New TestBase()
    Private ReadOnly Temp As RegistryKey
    ''' <summary>
    ''' The messages that the window showed while it opened.
    ''' </summary>
    Private Seen As List(Of String)

    ''' <summary>
    ''' Each test starts from no saved settings.
    ''' </summary>
    Public Sub New()
        Registry.CurrentUser.DeleteSubKeyTree("Software\Cyvinex\DE\Temp", False)
        Temp = Registry.CurrentUser.CreateSubKey("Software\Cyvinex\DE\Temp")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Temp.Dispose()
        Base.Dispose()
    End Sub

    ''' <summary>
    ''' The window as -c 12 [-v video...] opens it: the program reads its arguments from the command
    ''' line, which here is the test runner's, so the patient and the videos are handed in.
    ''' </summary>
    Private Function Open(ParamArray Videos As String()) As FrmMain
        Dim f As New FrmMain With {.KI = New KanjyaItem With {.KaruteNo = "12", .KanjyaMei = "山田 花子"}}
        f.PlayList.AddRange(Videos.Select(Function(v) New FrmMain.ThumItemClass(v)))
        Using d As New Dialogs(f)
            f.Show()
            Seen = d.Seen
        End Using
        Return f
    End Function

    ''' <summary>
    ''' A two-second video made by Debian's ffmpeg, red for its first second and blue for the next,
    ''' with the picture and the record (dated 5 March 2024) that the window's own clips have beside
    ''' them.
    ''' </summary>
    Private Function MakeVideo() As String
        Dim video = Path.Combine(Base.Folder, "clip.avi")
        Process.Start(New ProcessStartInfo("ffmpeg", "-v error -filter_complex ""color=c=red:s=320x240:r=10:d=1[a];color=c=blue:s=320x240:r=10:d=1[b];[a][b]concat"" -c:v mjpeg """ & video & """") With {.UseShellExecute = False}).WaitForExit()
        Using bmp As New Bitmap(320, 240)
            bmp.Save(Path.ChangeExtension(video, ".jpg"), Imaging.ImageFormat.Jpeg)
        End Using
        GlobalRegistry.NXmlClass.SaveXmlClass(Path.ChangeExtension(video, ".xml"), New ImageInfomation With {.ImageDate = #3/5/2024#}, GetType(ImageInfomation))
        Return video
    End Function

    ''' <summary>
    ''' Clicks list item n, as the mouse does.
    ''' </summary>
    Private Shared Sub Pick(l As Leadtools.WinForms.RasterImageList, n As Integer)
        Dim r = CType(l.GetType.GetMethod("Cell", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(l, {n}), Rectangle)
        l.GetType.GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(l, {New MouseEventArgs(MouseButtons.Left, 1, r.X + 1, r.Y + 1, 0)})
    End Sub

    Private Shared Sub Raise(c As Control, Method As String, Optional e As EventArgs = Nothing)
        c.GetType.GetMethod(Method, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {If(e, EventArgs.Empty)})
    End Sub

    <Fact>
    Public Sub OpensFromSavedSettingsWithoutACameraAndSaysSo()
        Temp.SetValue("VIDEO_CAMERA1", "0")
        Using f = Open()
            Assert.Equal({"カメラデバイスが１台もありません"}, Seen)
            Assert.StartsWith("12 山田 花子", f.tKanjya.Text)
            Assert.False(f.CmdCapture.Visible Or f.CmdRec.Visible Or f.CmdAutoRec.Visible Or f.CmdVideo.Visible)
            Assert.True(f.CmdSetting.Visible And f.CmdC1.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub ChannelButtonSwitchesChannelAndItsCameraStaysClosed()
        Temp.SetValue("VIDEO_CAMERA2", "0")
        Using f = Open()
            f.CmdC1.PerformClick()
            Assert.Equal(2, f.Device)
            Assert.False(f.CmdCapture.Visible)
            f.CmdC1.PerformClick()
            Assert.Equal(1, f.Device)
        End Using
    End Sub

    ''' <summary>
    ''' Record (F7) and the automatic clip have their buttons shown only once a camera opens, so with
    ''' none nothing is recorded and closing is not refused.
    ''' </summary>
    <Fact>
    Public Sub RecordingHasNoCameraToStartAndTheWindowStillCloses()
        Using f = Open()
            Raise(f, "OnKeyDown", New KeyEventArgs(Keys.F7))
            Assert.Equal("録画", f.CmdRec.Text)
            Assert.False(Directory.Exists(Path.Combine(Base.Folder, "12", "Video")))
            f.Close()
            Assert.True(f.IsDisposed)
        End Using
    End Sub

    ''' <summary>
    ''' The still button shows once a camera opens, and the channel button then shows it over the
    ''' player too. There is no camera here, so the test shows it as that does.
    ''' </summary>
    <Fact>
    Public Sub StillOfThePlayedVideoIsSavedWithItsRecordAndThumbnails()
        Using f = Open(MakeVideo())
            Pick(f.Ril, 0)
            f.TB.Value = 7500
            Raise(f.TB, "OnScroll")
            f.CmdCapture.Visible = True
            Using d As New Dialogs(f)
                f.CmdCapture.PerformClick()
                Assert.Empty(d.Seen)
            End Using
            Dim still = Directory.GetFiles(Path.Combine(Base.Folder, "12", "STILL"), "*.jpg").Single()
            Dim info = CType(GlobalRegistry.NXmlClass.LoadXmlClass(Path.ChangeExtension(still, ".xml"), GetType(ImageInfomation)), ImageInfomation)
            Assert.Equal(ExeIDEnum.Picture, info.ExeID)
            Assert.Equal(ImageTypeEnum.IntraOral, info.ImageType)
            Assert.Equal("12", info.KNo)
            Assert.Equal(#3/5/2024#, info.ImageDate)
            ' Three quarters into the video: its blue second.
            Using frame As New Bitmap(still),
                  thumb = Image.FromFile(Path.Combine(Base.Folder, "12", "STILL", "Thumbnail", Path.GetFileName(still))),
                  thumb500 = Image.FromFile(Path.Combine(Base.Folder, "12", "STILL", "Thumbnail500", Path.GetFileName(still)))
                Assert.True(frame.GetPixel(160, 120).B > 200 And frame.GetPixel(160, 120).R < 50)
                Assert.Equal(200, thumb.Height)
                Assert.Equal(240, thumb500.Height)
            End Using
            Assert.Equal({Path.ChangeExtension(still, ".xml")}, f.sXInfo)
            Pick(f.Ril, 1)
            Assert.True(f.Riv.Visible)
            Assert.Equal(240, f.Riv.Image.Height)
        End Using
    End Sub

    <Fact>
    Public Sub ListedVideoIsPlayedPausedSoughtAndDeleted()
        Dim video = MakeVideo()
        Using f = Open(video)
            Assert.True(f.PlayMode)
            Pick(f.Ril, 0)
            Assert.Equal(video, f.PC.SourceFile)
            Assert.Equal(Leadtools.Multimedia.PlayState.Running, f.PC.State)
            Raise(f.PC, "OnClick")
            Assert.Equal(Leadtools.Multimedia.PlayState.Paused, f.PC.State)
            Raise(f.PC, "OnClick")
            Assert.Equal(Leadtools.Multimedia.PlayState.Running, f.PC.State)
            f.TB.Value = 700
            Raise(f.TB, "OnScroll")
            Assert.Equal(700, f.PC.CurrentTrackingPosition)
            f.CmdDelete.PerformClick()
            Assert.Empty(f.Ril.Items)
            Assert.Empty(Directory.GetFiles(Base.Folder, "clip.*", SearchOption.AllDirectories))
        End Using
    End Sub

    <Fact>
    Public Sub SettingsDialogChoicesHoldAtTheNextStart()
        Using f = Open()
            Using t As New Timer With {.Interval = 200}
                AddHandler t.Tick, Sub()
                                       t.Stop()
                                       Dim s = Application.OpenForms.OfType(Of FrmSetting).Single()
                                       s.RbSOff.Checked = True
                                       s.RbCOff.Checked = True
                                       s.RbT10.Checked = True
                                       s.Close()
                                   End Sub
                t.Start()
                f.CmdSetting.PerformClick()
            End Using
        End Using
        Using f = Open()
            Assert.False(f.SoundFlg)
            Assert.False(f.AutoStop)
            Assert.Equal(10000, f.T5S.Interval)
        End Using
    End Sub
End Class
