Imports System.IO
Imports Microsoft.Win32
Imports Xunit

Public Class CaptureTests
    Implements IDisposable

    Private ReadOnly Base As New TestBase()
    Private ReadOnly Temp As RegistryKey
    ''' <summary>
    ''' Closes the error message boxes that a failure opens, so that a failing test ends.
    ''' </summary>
    Private ReadOnly Closer As New Timer With {.Interval = 1000}

    ''' <summary>
    ''' Each test starts from no saved settings but the stand-in camera on channel 1.
    ''' </summary>
    Public Sub New()
        Registry.CurrentUser.DeleteSubKeyTree("Software\Cyvinex\DE\Temp", False)
        Temp = Registry.CurrentUser.CreateSubKey("Software\Cyvinex\DE\Temp")
        Temp.SetValue("VIDEO_CAMERA1", "0")
        AddHandler Closer.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(o) TypeOf o IsNot FrmMain AndAlso TypeOf o IsNot FrmSetting).ToList.ForEach(Sub(o) o.Close())
        Closer.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Closer.Dispose()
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
        f.Show()
        Return f
    End Function

    Private Shared Sub WaitFor(Done As Func(Of Boolean), Seconds As Double)
        Dim limit = Now.AddSeconds(Seconds)
        While Not Done() AndAlso Now < limit
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
    End Sub

    ''' <summary>
    ''' Clicks list item n, as the mouse does.
    ''' </summary>
    Private Shared Sub Pick(l As Leadtools.WinForms.RasterImageList, n As Integer)
        Dim r = CType(l.GetType.GetMethod("Cell", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(l, {n}), Rectangle)
        l.GetType.GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(l, {New MouseEventArgs(MouseButtons.Left, 1, r.X + 1, r.Y + 1, 0)})
    End Sub

    Private Shared Sub Raise(c As Control, Method As String)
        c.GetType.GetMethod(Method, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub StillIsSavedWithItsRecordAndThumbnails()
        Using f = Open()
            Assert.True(f.CmdCapture.Visible)
            f.CmdCapture.PerformClick()
            Dim still = Directory.GetFiles(Path.Combine(Base.Folder, "12", "STILL"), "*.jpg").Single()
            Dim info = CType(GlobalRegistry.NXmlClass.LoadXmlClass(Path.ChangeExtension(still, ".xml"), GetType(ImageInfomation)), ImageInfomation)
            Assert.Equal(ExeIDEnum.Picture, info.ExeID)
            Assert.Equal(ImageTypeEnum.IntraOral, info.ImageType)
            Assert.Equal("12", info.KNo)
            Assert.Equal(Today, info.ImageDate)
            Using thumb = Image.FromFile(Path.Combine(Base.Folder, "12", "STILL", "Thumbnail", Path.GetFileName(still))),
                  thumb500 = Image.FromFile(Path.Combine(Base.Folder, "12", "STILL", "Thumbnail500", Path.GetFileName(still)))
                Assert.Equal(200, thumb.Height)
                Assert.Equal(480, thumb500.Height)
            End Using
            Assert.Single(f.Ril.Items)
            Assert.Equal({Path.ChangeExtension(still, ".xml")}, f.sXInfo)
        End Using
    End Sub

    <Fact>
    Public Sub AutomaticClipStopsAfterTheSavedLength()
        Temp.SetValue("VIDEO_TIME", 1, RegistryValueKind.DWord)
        Using f = Open()
            f.CmdAutoRec.PerformClick()
            Assert.Equal("録画停止", f.CmdRec.Text)
            WaitFor(Function() f.CmdRec.Text = "録画", 3)
            Assert.Equal("録画", f.CmdRec.Text)
        End Using
        Dim clip = Directory.GetFiles(Path.Combine(Base.Folder, "12", "Video"), "*.avi").Single()
        Assert.True(New FileInfo(clip).Length > 0)
        Dim info = CType(GlobalRegistry.NXmlClass.LoadXmlClass(Path.ChangeExtension(clip, ".xml"), GetType(ImageInfomation)), ImageInfomation)
        Assert.Equal(ExeIDEnum.Video, info.ExeID)
        Assert.Equal(Path.GetFileName(clip), info.SourceFile)
        ' The clip's picture is the first frame marked as film: black bands with white holes.
        Using frame As New Bitmap(Path.ChangeExtension(clip, ".jpg"))
            Assert.True(frame.GetPixel(48, 20).GetBrightness < 0.2)
            Assert.True(frame.GetPixel(16, 20).GetBrightness > 0.8)
        End Using
    End Sub

    <Fact>
    Public Sub RecordingStopsByItselfAfterTheTimeLimitAndTheWindowStaysOpenUntilThen()
        Using f = Open()
            f.TAuto.Interval = 500
            f.CmdRec.PerformClick()
            Assert.Equal("録画停止", f.CmdRec.Text)
            f.Close()
            Assert.True(f.Visible)
            WaitFor(Function() f.CmdRec.Text = "録画", 3)
            Assert.Equal("録画", f.CmdRec.Text)
            f.Close()
            Assert.True(f.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub SettingsDialogChoicesHoldAtTheNextStart()
        Temp.DeleteValue("VIDEO_CAMERA1")
        Using f = Open()
            Assert.False(f.CmdCapture.Visible)
            Using t As New Timer With {.Interval = 200}
                AddHandler t.Tick, Sub()
                                       t.Stop()
                                       Dim s = Application.OpenForms.OfType(Of FrmSetting).Single()
                                       s.CmbCamera.SelectedIndex = 0
                                       s.RbSOff.Checked = True
                                       s.RbCOff.Checked = True
                                       s.RbT10.Checked = True
                                       s.Close()
                                   End Sub
                t.Start()
                f.CmdSetting.PerformClick()
            End Using
            Assert.True(f.CmdCapture.Visible)
        End Using
        Using f = Open()
            Assert.True(f.CmdCapture.Visible)
            Assert.False(f.SoundFlg)
            Assert.False(f.AutoStop)
            Assert.Equal(10000, f.T5S.Interval)
        End Using
    End Sub

    <Fact>
    Public Sub ChannelButtonOpensTheOtherChannelsCamera()
        Using f = Open()
            f.CmdC1.PerformClick()
            Assert.Equal(2, f.Device)
            Assert.False(f.CmdCapture.Visible)
            f.CmdC1.PerformClick()
            Assert.Equal(1, f.Device)
            Assert.True(f.CmdCapture.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub ListItemsArePlayedShownAndDeleted()
        Dim video = Path.Combine(Base.Folder, "clip.avi")
        File.WriteAllText(video, "video")
        Using bmp As New Bitmap(64, 48)
            bmp.Save(Path.ChangeExtension(video, ".jpg"), Imaging.ImageFormat.Jpeg)
        End Using
        GlobalRegistry.NXmlClass.SaveXmlClass(Path.ChangeExtension(video, ".xml"), New ImageInfomation With {.ImageDate = #3/5/2024#}, GetType(ImageInfomation))
        Using f = Open(video)
            Assert.True(f.PlayMode)
            Assert.False(f.CmdCapture.Visible)
            Pick(f.Ril, 0)
            Assert.Equal(video, f.PC.SourceFile)
            Assert.Equal(Leadtools.Multimedia.PlayState.Running, f.PC.State)
            Raise(f.PC, "OnClick")
            Assert.Equal(Leadtools.Multimedia.PlayState.Paused, f.PC.State)
            f.TB.Value = 700
            Raise(f.TB, "OnScroll")
            Assert.Equal(700, f.PC.CurrentTrackingPosition)

            f.CmdVideo.PerformClick()
            f.CmdCapture.PerformClick()
            Pick(f.Ril, 1)
            Assert.True(f.Riv.Visible)
            Assert.NotNull(f.Riv.Image)
            f.CmdDelete.PerformClick()
            Assert.Single(f.Ril.Items)
            Assert.Empty(Directory.GetFiles(Path.Combine(Base.Folder, "12", "STILL"), "*", SearchOption.AllDirectories))
            Assert.Empty(f.sXInfo)
        End Using
    End Sub
End Class
