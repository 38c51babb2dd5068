' Hosts a live camera capture control and a playback control in one grid so the user can take
' still images, record AVI video and review captured items for one patient. The constructor builds
' the WinForms hosts, reads registry settings, fills the header text and adds thumbnails for any
' items passed in. The first Activated event starts a one-second timer whose tick picks capture or
' playback and opens the camera chosen by Device. Recording() writes a marked still, XML metadata
' and thumbnails, then restarts capture in video mode. A recording ends through the record button,
' the T5S or TAuto timers, or a thumbnail click, and each of these returns the capture control to
' still mode. The NowRecording flag is shared by all of these paths and also blocks closing.
Imports Leadtools.Codecs
Imports Leadtools.Drawing
Imports Leadtools
Imports Leadtools.Multimedia
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Forms.Integration
Imports System.Windows.Threading

Partial Public Class WinVCapture
    Inherits System.Windows.Window
#Region "プロパティ"
    ''' <summary>
    ''' Set only by the constructor from VIDEO_SOUND; when True, CmdCapture_Click plays a sound
    ''' after each saved still.
    ''' </summary>
    Property SoundFlg As Boolean
    ''' <summary>
    ''' Set from VIDEO_AUTO_STOP; when True, Recording() enables TAuto, so any recording is ended
    ''' after five minutes.
    ''' </summary>
    Property AutoStop As Boolean
    ''' <summary>
    ''' Kept in still capture mode with preview between recordings, so GetStillImage and
    ''' SaveStillBitmap can grab frames from it.
    ''' </summary>
    Friend WithEvents CC As CaptureCtrl
    ''' <summary>
    ''' Plays the AVI of a clicked thumbnail and supplies frames when a still is taken during
    ''' playback.
    ''' </summary>
    Friend WithEvents PC As PlayCtrl

    Dim CCHost As WindowsFormsHost
    Dim PCHost As WindowsFormsHost
    ''' <summary>
    ''' Length of an auto recording started by CmdAutoRec, in seconds, taken from VIDEO_TIME.
    ''' </summary>
    Friend WithEvents T5S As New DispatcherTimer
    ''' <summary>
    ''' Five-minute limit on any recording, enabled only when AutoStop is True.
    ''' </summary>
    Friend WithEvents TAuto As New DispatcherTimer
    ''' <summary>
    ''' One-shot delay after the first activation, before the camera is opened.
    ''' </summary>
    Friend WithEvents TFirst As New DispatcherTimer
    ''' <summary>
    ''' True from a successful Recording() until the recording is stopped; while True, closing the
    ''' window is cancelled.
    ''' </summary>
    Dim NowRecording As Boolean = False
    Property PlayMode As Boolean
    ''' <summary>
    ''' The value 1 selects the "...1" registry keys; any other value selects the "...2" keys in
    ''' SetCamera.
    ''' </summary>
    Property Device As Integer = 1
    Property gr As GlobalRegistry
    Property BS As BaseSettingInfo
    Property KI As KanjyaItem
    Property Codec As RasterCodecs

    ''' <summary>
    ''' One captured item. For stills vFilename stays empty, so Item_Click shows the image instead
    ''' of playing a video. Satsueibi is read when a still is taken from playback.
    ''' </summary>
    Public Class ThumItemClass
        Property Filename As String
        Property xFilename As String
        Property vFilename As String
        Property tFilename As String
        Property t5Filename As String
        Property Img As System.Windows.Media.Imaging.BitmapImage
        Property Meisyo As String
        Property Satsueibi As DateTime
    End Class
    ''' <summary>
    ''' The list passed to the constructor; each entry becomes a thumbnail tile in list order.
    ''' </summary>
    Property PlayList As List(Of ThumItemClass)
#End Region

    ''' <summary>
    ''' Only loads the XAML; the hosts, controls, timers' intervals and settings stay unset here.
    ''' </summary>
    Sub New()

        InitializeComponent()
    End Sub

    Sub New(gr As GlobalRegistry, BS As BaseSettingInfo, KI As KanjyaItem, Codec As RasterCodecs,
            Optional PlayMode As Boolean = False, Optional Device As Integer = 1, Optional pl As List(Of ThumItemClass) = Nothing)

        InitializeComponent()

        Me.gr = gr
        Me.BS = BS
        Me.KI = KI
        Me.Codec = Codec
        Me.PlayMode = PlayMode
        Me.Device = Device
        Me.PlayList = pl

        ' The WinForms capture and play controls can only appear in WPF through WindowsFormsHost.
        ' Both hosts share GridHost, and later code only switches which one is visible.
        CCHost = New WindowsFormsHost
        PCHost = New WindowsFormsHost
        CC = New CaptureCtrl
        PC = New PlayCtrl


        PCHost.Visibility = Visibility.Visible
        CCHost.Visibility = Visibility.Visible
        CCHost.Child = CC
        PCHost.Child = PC

        PC.BackColor = System.Drawing.ColorTranslator.FromHtml("#363947")
        CC.BackColor = System.Drawing.ColorTranslator.FromHtml("#363947")


        ' In a Grid, later children draw on top, so CCHost covers PCHost until TFirst_Tick
        ' collapses one of them.
        GridHost.Children.Add(PCHost)
        GridHost.Children.Add(CCHost)

        ' The default of 1 means sound and auto stop are on unless the registry holds a different
        ' value.
        If Functions.GetRegData("VIDEO_SOUND", 1) = 1 Then SoundFlg = True
        If Functions.GetRegData("VIDEO_AUTO_STOP", 1) = 1 Then AutoStop = True

        ' A registry value that can't be turned into a TimeSpan falls back to 5 seconds. For
        ' example, VIDEO_TIME = 10 makes an auto recording last 10 seconds.
        Try
            T5S.Interval = New TimeSpan(0, 0, Functions.GetRegData("VIDEO_TIME", 5))
        Catch ex As Exception
            T5S.Interval = New TimeSpan(0, 0, 5)
        End Try

        TAuto.Interval = New TimeSpan(0, 5, 0)
        TFirst.Interval = New TimeSpan(0, 0, 1)

        CC.VideoWindowSizeMode = SizeMode.ActualSize
        PC.VideoWindowSizeMode = SizeMode.ActualSize


        ' Age and birthday are appended only when Tanjyobi is set.
        tKanjya.Text = KI.KaruteNo & " " & KI.KanjyaMei & " " & KI.SexName & " "
        If KI.Tanjyobi <> Nothing Then
            With tKanjya
                .Text &= KI.Nenrei & "才(" & KI.Tanjyobi.ToString("yyyy/MM/dd") & ")"
            End With
        End If
        ' Shows whichever of the two names are non-empty, joined with " / " when both are present.
        If KI.TantoIshi <> "" And KI.TantoEiseishi <> "" Then
            tTanto.Text = "担当Dr:" & KI.TantoIshi & " / 担当DH:" & KI.TantoEiseishi
        ElseIf KI.TantoIshi <> "" Then
            tTanto.Text = "担当Dr:" & KI.TantoIshi
        ElseIf KI.TantoEiseishi <> "" Then
            tTanto.Text = "担当DH:" & KI.TantoEiseishi
        Else
            tTanto.Text = ""
        End If
        If pl IsNot Nothing Then
            For Each IT As ThumItemClass In pl
                PictureAdd(IT)
            Next
        End If
    End Sub

    ''' <summary>
    ''' The dialog gets this window and CC and runs modally. Afterwards SetCamera rereads the
    ''' registry values for the current Device and restarts preview.
    ''' </summary>
    Private Sub CmdSetting_Click(sender As Object, e As RoutedEventArgs) Handles CmdSetting.Click
        Dim CFM As New WinCameraSetting
        CFM.MWindow = Me
        CFM.CC = CC
        CFM.Owner = Me
        CFM.ShowDialog()
        SetCamera(Device)
    End Sub

    Private Sub WinVCapture_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' Removing the handler makes the setup run only on the first activation. The one-second
        ' TFirst delay lets the window appear before the camera is opened.
        RemoveHandler Me.Activated, AddressOf WinVCapture_Activated

        TFirst.IsEnabled = True
    End Sub

    ''' <summary>
    ''' Uses the per-camera registry indices for camera Mode (1 or 2); -1 means not configured.
    ''' Returns True once preview is running in still mode. On failure it hides the capture buttons,
    ''' shows Live, and clears the device selection.
    ''' </summary>
    Private Function SetCamera(Mode As Integer) As Boolean
        Dim Camera As Integer
        Dim SubType As Integer
        Dim Size As Integer
        Dim Port As Integer
        Dim Ret = False

        ' Any Mode other than 1 reads the camera 2 keys.
        If Mode = 1 Then
            Camera = Functions.GetRegData("VIDEO_CAMERA1", "-1")
            SubType = Functions.GetRegData("VIDEO_SUBTYPE1", "-1")
            Size = Functions.GetRegData("VIDEO_SIZE1", "-1")
            Port = Functions.GetRegData("VIDEO_PORT1", "-1")
        Else
            Camera = Functions.GetRegData("VIDEO_CAMERA2", "-1")
            SubType = Functions.GetRegData("VIDEO_SUBTYPE2", "-1")
            Size = Functions.GetRegData("VIDEO_SIZE2", "-1")
            Port = Functions.GetRegData("VIDEO_PORT2", "-1")
        End If

        ' With no camera index stored, nothing is opened and the failure branch below hides the
        ' capture buttons.
        If Camera < 0 Then
            Ret = False
        Else
            Try

                ' Each value is a position in the control's lists. An index past the end throws,
                ' which is caught and treated as failure. Port, subtype and size are applied only
                ' when set and when the list has entries.
                If Camera > -1 Then CC.VideoDevices.Item(Camera).Selected = True 'カメラ選択
                If Port > -1 And CC.VideoInputs.Count > 0 Then CC.VideoInputs.Item(Port).Selected = True 'ビデオ
                If SubType > -1 And CC.VideoCaptureSubTypes.Count > 0 Then CC.VideoCaptureSubTypes.Item(SubType).Selected = True  '形式
                If Size > -1 And CC.VideoCaptureSizes.Count > 0 Then CC.VideoCaptureSizes.Item(Size).Selected = True '大きさ
                ' MJPEG is always the compressor, so it also applies to the AVI files that
                ' Recording() writes.
                CC.VideoCompressors.MJpeg.Selected = True

                CC.Preview = True

                ' Still mode keeps preview running and lets frames be grabbed; Recording() later
                ' switches to video mode.
                CC.StartCapture(CaptureMode.Still)

                Ret = True
            Catch ex As Exception
                Ret = False
            End Try
        End If

        If Ret = True Then
            CmdCapture.Visibility = Visibility.Visible
            LCapture.Visibility = Visibility.Visible
            CmdRec.Visibility = Visibility.Visible
            LRec.Visibility = Visibility.Visible
            CmdAutoRec.Visibility = Visibility.Visible
            LAutoRec.Visibility = Visibility.Visible
            CmdVideo.Visibility = Visibility.Collapsed
            LVideo.Visibility = Visibility.Collapsed
        Else
            CmdCapture.Visibility = Visibility.Collapsed
            LCapture.Visibility = Visibility.Collapsed
            CmdRec.Visibility = Visibility.Collapsed
            LRec.Visibility = Visibility.Collapsed
            CmdAutoRec.Visibility = Visibility.Collapsed
            LAutoRec.Visibility = Visibility.Collapsed
            CmdVideo.Visibility = Visibility.Visible
            LVideo.Visibility = Visibility.Visible
            ' CmdVideo_Click checks for a selection of -1 to decide whether SetCamera must be
            ' tried again.
            CC.VideoDevices.Selection = -1
        End If

        Return Ret
    End Function
    Private Function Recording() As Boolean
        ' One timestamp ID names the still, AVI, XML and both thumbnails, so they pair up by name.
        ' For example, a time of 14:03:07.045 gives an ID ending in "140307045". Stills taken in
        ' the same millisecond would share a name.
        Dim NowDate As DateTime = Now
        Dim FilePath As String = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "Video")
        Dim ID As String = NowDate.ToString("yyyyMMddHHmmss") & String.Format("{0:D3}", NowDate.Millisecond)
        Dim StillName As String = NFil.GetFullPath(FilePath, ID & ".jpg")
        Dim VideoName As String = NFil.GetFullPath(FilePath, ID & ".avi")
        Dim xName As String = NFil.GetFullPath(FilePath, ID & ".xml")
        Dim tName, t5Name As String
        tName = NFil.GetFullPath(FilePath, "Thumbnail\" & ID & ".jpg")
        t5Name = NFil.GetFullPath(FilePath, "Thumbnail500\" & ID & ".jpg")

        ' A failed CreateDirectory is ignored; the save below then throws, and the catch reports
        ' the error.
        If NFol.FolderExt(FilePath) = False Then
            Try
                System.IO.Directory.CreateDirectory(FilePath)
            Catch ex As Exception

            End Try
        End If

        Try
            ' The still is grabbed while capture is still in still mode, before StopCapture
            ' switches it to video.
            CC.SaveStillBitmap(StillName, StillFormatType.JPEG, 100, 0, 5000)

            Dim PicImg As RasterImage = Codec.Load(StillName)
            If PicImg Is Nothing Then
                MessageBox.Show("エラーが発生し、保存できませんでした")
                Return False

            End If

            ' Draws black bands at 5% and 95% of the height, with a pen one tenth of the height
            ' wide, then ten white holes along each band. For a 640x480 image the pen is 48 px,
            ' the bands are at y=24 and y=456, and each hole is 32x29 at x=64*i, y=10 and y=442.
            Using can As New RasterImageGdiPlusGraphicsContainer(PicImg)
                Dim Fpen As New System.Drawing.Pen(System.Drawing.Brushes.Black, CType((PicImg.ImageHeight / 10), Single))
                can.Graphics.DrawLine(Fpen, 0, CSng(PicImg.Height * 0.05), PicImg.Width, CSng(PicImg.Height * 0.05))
                can.Graphics.DrawLine(Fpen, 0, CSng(PicImg.Height * 0.95), PicImg.Width, CSng(PicImg.Height * 0.95))
                For i = 0 To 9
                    Dim pb As New System.Drawing.Rectangle
                    pb.Width = PicImg.Width * 0.05
                    pb.Height = PicImg.Height * 0.06
                    pb.X = PicImg.Width * i / 10
                    pb.Y = PicImg.Height * 0.02
                    can.Graphics.FillRectangle(System.Drawing.Brushes.White, pb)
                    pb.Y = PicImg.Height * 0.92
                    can.Graphics.FillRectangle(System.Drawing.Brushes.White, pb)
                Next
                Fpen.Dispose()
            End Using
            ' Overwrites the raw still with the marked version, so the thumbnails below show the
            ' marks too.
            Codec.Save(PicImg, StillName, RasterImageFormat.Jpeg, 24)
            PicImg.Dispose()

            Dim I9 As New ImageInfomation

            I9.ExeID = ExeIDEnum.Video 'データ区分
            I9.ID = ID    'ファイル名（数字）
            I9.ImageDate = Today   '画像日付
            I9.ImageType = ImageTypeEnum.Video    '画像区分
            ' The metadata points at the AVI, while ID names the marked JPEG.
            I9.SourceFile = ID & ".avi"   'ファイル名

            I9.KNo = KI.KaruteNo        'カルテ番号（検索結果クリックで移動）
            GlobalRegistry.NXmlClass.SaveXmlClass(xName, I9, GetType(ImageInfomation), False)  'ＸＭＬ保存
            MakeThumbnail.GetThumImage(StillName, tName)
            MakeThumbnail.GetThumImage500(StillName, t5Name)

            ' Setting vFilename makes a click on this tile play the recording instead of showing
            ' the still.
            Dim IT As New ThumItemClass
            IT.Filename = StillName
            IT.t5Filename = t5Name
            IT.tFilename = tName
            IT.xFilename = xName
            IT.vFilename = VideoName
            IT.Meisyo = NowDate.ToString("HH:mm:ss")
            PictureAdd(IT)

            gr.SetLog("DeltalExplorer", KI.KaruteNo, KI.KanjyaMei, "(ビデオ録画)" & StillName)

            ' Capture has to stop before the target file and format can be set for video mode; the
            ' AVI uses the same ID as the still.
            CC.StopCapture()
            CC.TargetFile = VideoName
            CC.TargetFormat = TargetFormatType.Avi
            CC.StartCapture(CaptureMode.Video) '録画


            If AutoStop = True Then TAuto.IsEnabled = True
            NowRecording = True
        Catch ex As Exception
            MessageBox.Show("エラーが発生し、保存できませんでした")
            Return False
        End Try

        Return True
    End Function
    Private Sub CmdRec_Click(sender As Object, e As RoutedEventArgs) Handles CmdRec.Click
        ' Stops a manual recording. T5S isn't cleared here because CmdAutoRec disables CmdRec
        ' during an auto recording.
        If NowRecording = True Then
            Acs.Visibility = Visibility.Visible
            tStatus.Text = "録画終了処理中です"
            ' Lets the overlay and status text render before the blocking StopCapture call.
            DoEvents()

            CC.StopCapture()
            CC.StartCapture(CaptureMode.Still)
            TAuto.IsEnabled = False
            Acs.Visibility = Visibility.Collapsed

            CmdRec.Tag = "録画"
            CmdCapture.IsEnabled = True
            CmdAutoRec.IsEnabled = True
            CmdC1.IsEnabled = True
            CmdC2.IsEnabled = True
            CmdClose.IsEnabled = True
            NowRecording = False
        Else
            Acs.Visibility = Visibility.Visible
            tStatus.Text = "録画準備中です"
            DoEvents()
            ' Recording() may already have stopped the still capture, so still mode is restarted
            ' on failure.
            If Recording() = False Then
                CC.StopCapture()
                CC.StartCapture(CaptureMode.Still)
                Acs.Visibility = Visibility.Collapsed
                Exit Sub
            End If
            ' Acs stays visible on success and shows the recording status; EndRecording or the
            ' stop branch hides it.
            CmdCapture.IsEnabled = False
            CmdAutoRec.IsEnabled = False
            CmdC1.IsEnabled = False
            CmdC2.IsEnabled = False
            CmdClose.IsEnabled = False
            tStatus.Text = "録画中です"
            CmdRec.Tag = "録画停止"
        End If
    End Sub

    ''' <summary>
    ''' Handles both timers. Disabling both first means whichever fires first ends the recording
    ''' only once.
    ''' </summary>
    Private Sub T5S_Tick(sender As Object, e As EventArgs) Handles T5S.Tick, TAuto.Tick
        TAuto.IsEnabled = False
        T5S.IsEnabled = False
        If NowRecording = True Then
            tStatus.Text = "録画終了処理中です"
            DoEvents()

            EndRecording()
        End If
    End Sub

    ''' <summary>
    ''' Stops the recording, goes back to still mode and enables the buttons that a recording
    ''' disabled.
    ''' </summary>
    Private Sub EndRecording()
        CC.StopCapture()
        CC.StartCapture(CaptureMode.Still)
        NowRecording = False
        Acs.Visibility = Visibility.Collapsed
        CmdCapture.IsEnabled = True
        CmdRec.IsEnabled = True
        CmdAutoRec.IsEnabled = True
        CmdRec.Tag = "録画"
        CmdC1.IsEnabled = True
        CmdC2.IsEnabled = True
        CmdClose.IsEnabled = True
    End Sub


    Private Sub CmdCapture_Click(sender As Object, e As RoutedEventArgs) Handles CmdCapture.Click
        ' Stills go to the STILL folder and use the same timestamp naming as Recording().
        Dim FilePath As String = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "STILL")
        Dim NowDate As DateTime = Now
        Dim ID As String = NowDate.ToString("yyyyMMddHHmmss") & String.Format("{0:D3}", NowDate.Millisecond)
        Dim sName As String = NFil.GetFullPath(FilePath, ID & ".jpg")
        Dim xName As String = NFil.GetFullPath(FilePath, ID & ".xml")
        Dim tName, t5Name As String
        tName = NFil.GetFullPath(FilePath, "Thumbnail\" & ID & ".jpg")
        t5Name = NFil.GetFullPath(FilePath, "Thumbnail500\" & ID & ".jpg")
        If NFol.FolderExt(FilePath) = False Then
            Try
                System.IO.Directory.CreateDirectory(FilePath)
            Catch ex As Exception

            End Try
        End If

        Try
            Dim I9 As New ImageInfomation

            ' A visible PCHost means playback is shown, so the frame comes from PC instead of the
            ' camera.
            If PCHost.Visibility = Visibility.Visible Then 'プレビュー
                Try
                    Using Frame As System.Drawing.Image = PC.GetStillImage(-1)
                        Using RImg As RasterImage = RasterImageConverter.ConvertFromImage(Frame, ConvertFromImageOptions.None)
                            Codec.Save(RImg, sName, RasterImageFormat.Jpeg, 24)
                        End Using
                    End Using
                Catch
                End Try
                ' If the first grab saved nothing, the still tap is switched to the next sample
                ' and the same position is sought again before a second try. If that also fails,
                ' the exception below shows the error message.
                If NFil.FileExt(sName) = False Then
                    Dim RowP As Integer = PC.CurrentTrackingPosition
                    Try
                        PC.StillTap = PlayStillTap.HighNextSample
                        PC.CurrentTrackingPosition = RowP
                        Using Frame As System.Drawing.Image = PC.GetStillImage(-1)
                            Using RImg As RasterImage = RasterImageConverter.ConvertFromImage(Frame, ConvertFromImageOptions.None)
                                Codec.Save(RImg, sName, RasterImageFormat.Jpeg, 24)
                            End Using
                        End Using
                    Catch
                    End Try
                End If
                If NFil.FileExt(sName) = False Then
                    Throw New System.Exception
                End If
                ' The selected tile's Satsueibi, when set, becomes the image date, so a frame
                ' taken from playback keeps its recorded date.
                Dim ILI As ThumItemClass = CType(OldB.DataContext, ThumItemClass)
                If ILI.Satsueibi <> Nothing Then
                    I9.ImageDate = ILI.Satsueibi
                Else
                    I9.ImageDate = Today   '撮影日、動画が静止画の場合は、画像に従う
                End If
                ' Playback is resumed if it was paused.
                If PC.State = PlayState.Paused Then PC.Run()
            Else
                Try
                    Using Frame As System.Drawing.Image = CC.GetStillImage(-1)
                        Using RImg As RasterImage = RasterImageConverter.ConvertFromImage(Frame, ConvertFromImageOptions.None)
                            Codec.Save(RImg, sName, RasterImageFormat.Jpeg, 24)
                        End Using
                    End Using
                Catch
                End Try
                ' If GetStillImage produced no file, the capture control saves the still directly.
                If NFil.FileExt(sName) = False Then
                    CC.SaveStillBitmap(sName, StillFormatType.JPEG, 100, 0, 5000)
                End If
                I9.ImageDate = Today   '撮影日、動画が静止画の場合は、画像に従う
            End If

            ' Marked as a picture with no vFilename, so its tile opens as an image.
            I9.ExeID = ExeIDEnum.Picture 'データ区分
            I9.ID = ID    'ファイル名（数字）
            I9.ImageType = ImageTypeEnum.IntraOral    '画像区分
            I9.KNo = KI.KaruteNo        'カルテ番号（検索結果クリックで移動）
            GlobalRegistry.NXmlClass.SaveXmlClass(xName, I9, GetType(ImageInfomation), False)  'ＸＭＬ保存
            MakeThumbnail.GetThumImage(sName, tName)
            MakeThumbnail.GetThumImage500(sName, t5Name)

            Dim IT As New ThumItemClass
            IT.Filename = sName
            IT.t5Filename = t5Name
            IT.tFilename = tName
            IT.xFilename = xName
            IT.Meisyo = NowDate.ToString("HH:mm:ss")
            PictureAdd(IT)

            gr.SetLog("DeltalExplorer", KI.KaruteNo, KI.KanjyaMei, "(ビデオ静止画取得)" & sName)
            ' A failure to play the sound is ignored, so the still counts as saved.
            If SoundFlg = True Then
                Try
                    MPlayer.Open(New Uri("./Sound/movie.wav", UriKind.Relative))
                    MPlayer.Play()
                Catch ex As Exception

                End Try
            End If
        Catch ex As Exception
            MessageBox.Show("エラーが発生し、保存できませんでした")
        End Try


    End Sub

    Private Sub WinVCapture_Closed(sender As Object, e As EventArgs) Handles Me.Closed

    End Sub

    ''' <summary>
    ''' Device keeps the choice, so the settings dialog and CmdVideo reopen this camera.
    ''' </summary>
    Private Sub CmdC2_Click(sender As Object, e As RoutedEventArgs) Handles CmdC2.Click
        Acs.Visibility = Visibility.Visible
        tStatus.Text = "カメラデバイスにアクセス中です"
        Device = 2
        SetCamera(Device)
        Acs.Visibility = Visibility.Collapsed
    End Sub

    Private Sub CmdC1_Click(sender As Object, e As RoutedEventArgs) Handles CmdC1.Click
        Acs.Visibility = Visibility.Visible
        tStatus.Text = "カメラデバイスにアクセス中です"
        Device = 1
        SetCamera(Device)
        Acs.Visibility = Visibility.Collapsed
    End Sub
    ''' <summary>
    ''' Returns from playback to the live view. The camera is reopened only if no device is
    ''' selected; otherwise only the capture buttons are shown again.
    ''' </summary>
    Private Sub CmdVideo_Click(sender As Object, e As RoutedEventArgs) Handles CmdVideo.Click
        Acs.Visibility = Visibility.Visible
        tStatus.Text = "カメラデバイスにアクセス中です"
        If CC.VideoDevices.Selection = -1 Then
            SetCamera(Device)
        Else
            CmdCapture.Visibility = Visibility.Visible
            LCapture.Visibility = Visibility.Visible
            CmdRec.Visibility = Visibility.Visible
            LRec.Visibility = Visibility.Visible
            CmdAutoRec.Visibility = Visibility.Visible
            LAutoRec.Visibility = Visibility.Visible
        End If

        PlayMode = False
        CCHost.Visibility = Visibility.Visible
        PCHost.Visibility = Visibility.Collapsed
        RIV.Visibility = Visibility.Collapsed

        Acs.Visibility = Visibility.Collapsed
    End Sub

    ''' <summary>
    ''' Starts a recording that T5S ends after VIDEO_TIME seconds. Clicks made while already
    ''' recording do nothing. CmdRec is disabled so the timer is the normal way to stop.
    ''' </summary>
    Private Sub CmdAutoRec_Click(sender As Object, e As RoutedEventArgs) Handles CmdAutoRec.Click
        If Not NowRecording Then
            Acs.Visibility = Visibility.Visible
            tStatus.Text = "録画準備中です"
            DoEvents()

            If Recording() = False Then
                CC.StopCapture()
                CC.StartCapture(CaptureMode.Still)
                Acs.Visibility = Visibility.Collapsed
                Exit Sub
            End If

            T5S.IsEnabled = True
            CmdCapture.IsEnabled = False
            CmdRec.IsEnabled = False
            CmdC1.IsEnabled = False
            CmdC2.IsEnabled = False
            CmdClose.IsEnabled = False
            tStatus.Text = "録画中です"
        End If
    End Sub

    ''' <summary>
    ''' Runs once. In play mode it only shows the playback host. Otherwise it marks the button for
    ''' Device and opens that camera, or hides every action button when no video device exists.
    ''' </summary>
    Private Sub TFirst_Tick(sender As Object, e As EventArgs) Handles TFirst.Tick
        TFirst.IsEnabled = False
        If PlayMode = True Then
            CCHost.Visibility = Visibility.Collapsed
            PCHost.Visibility = Visibility.Visible
            RIV.Visibility = Visibility.Collapsed

        Else
            CCHost.Visibility = Visibility.Visible
            PCHost.Visibility = Visibility.Collapsed
            RIV.Visibility = Visibility.Collapsed
            If Device = 1 Then
                CmdC1.IsChecked = True
            Else
                CmdC2.IsChecked = True
            End If

            If CC.VideoDevices.Count > 0 Then
                SetCamera(Device)
            Else
                CmdCapture.Visibility = Visibility.Collapsed
                LCapture.Visibility = Visibility.Collapsed
                CmdRec.Visibility = Visibility.Collapsed
                LRec.Visibility = Visibility.Collapsed
                CmdAutoRec.Visibility = Visibility.Collapsed
                LAutoRec.Visibility = Visibility.Collapsed
                CmdVideo.Visibility = Visibility.Collapsed
                LVideo.Visibility = Visibility.Collapsed
                MessageBox.Show("カメラデバイスが１台もありません")
            End If
        End If

        Acs.Visibility = Visibility.Collapsed
    End Sub

    ''' <summary>
    ''' Builds a 184x150 tile holding a select button and a delete button and appends it to IL. Img
    ''' is loaded from Filename for the button template to show.
    ''' </summary>
    Private Sub PictureAdd(Item As ThumItemClass)
        Dim Bimg As New System.Windows.Media.Imaging.BitmapImage
        Functions.ReadBitmapImageFromStream(Bimg, Item.Filename)
        Item.Img = Bimg

        Dim Grd As New Grid
        Dim Bt As New Button
        Bt.DataContext = Item
        Bt.Template = Me.FindResource("ButtonTemplateList")
        Bt.VerticalAlignment = System.Windows.VerticalAlignment.Top
        Bt.HorizontalAlignment = HorizontalAlignment.Center
        Bt.Margin = New Thickness(0, 0, 0, 0)
        ' Tag "0" or "1" tells whether this tile is the selected one; Item_Click switches it.
        Bt.Tag = "0"

        Grd.Background = Brushes.White
        Grd.Height = 150
        Grd.Width = 184
        Grd.Tag = Item

        Dim BD As New Button
        BD.Template = Me.FindResource("ButtonTemplateDelete")
        BD.VerticalAlignment = System.Windows.VerticalAlignment.Top
        BD.HorizontalAlignment = HorizontalAlignment.Right
        BD.Margin = New Thickness(0, 8, 12, 0)

        BD.Width = 20
        BD.Height = 20
        ' The delete handler reads the item from Tag, because BD has no DataContext set.
        BD.Tag = Item
        AddHandler BD.Click, AddressOf CmdPicDelete_Click

        AddHandler Bt.Click, AddressOf Item_Click
        Grd.Children.Add(Bt)
        Grd.Children.Add(BD)

        Grd.Margin = New Thickness(10, 10, 0, 0)
        IL.Children.Add(Grd)


    End Sub

    ''' <summary>
    ''' The tile selected last, kept so its highlight can be cleared when another tile is clicked.
    ''' </summary>
    Private OldB As Button
    Private OldG As Grid
    ''' <summary>
    ''' Plays the capture sound in CmdCapture_Click.
    ''' </summary>
    Friend MPlayer As New System.Windows.Media.MediaPlayer()
    Private Sub Item_Click(sender As Object, e As RoutedEventArgs)
        Dim BT As Button = CType(sender, Button)
        Dim ID As ThumItemClass = CType(BT.DataContext, ThumItemClass)
        If OldB IsNot Nothing Then
            OldB.Tag = "0"
            OldG.Background = Brushes.White
        End If

        ' Any recording is ended before playback replaces the live view, because CCHost is hidden
        ' next.
        TAuto.IsEnabled = False
        T5S.IsEnabled = False
        If NowRecording = True Then
            EndRecording()
        End If

        CCHost.Visibility = Visibility.Collapsed
        PlayMode = True
        ' Items with an AVI play in PC; stills are loaded through Codec and shown in RIV.
        If ID.vFilename <> "" Then
            PC.SourceFile = ID.vFilename
            RIV.Visibility = Visibility.Collapsed
            PCHost.Visibility = Visibility.Visible
            PC.Run()
        Else
            RIV.Visibility = Visibility.Visible
            PCHost.Visibility = Visibility.Collapsed
            Dim Po As RasterImage = Codec.Load(ID.Filename)
            RIV.Image = Po
        End If

        BT.Tag = "1"
        CType(BT.Parent, Grid).Background = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#5593D7"), Color))
        OldB = BT
        OldG = CType(BT.Parent, Grid)
        ' In playback, stills can still be taken from the shown frame, but recording is hidden
        ' until CmdVideo returns to live.
        CmdVideo.Visibility = Visibility.Visible
        LVideo.Visibility = Visibility.Visible

        CmdCapture.Visibility = Visibility.Visible
        LCapture.Visibility = Visibility.Visible
        CmdRec.Visibility = Visibility.Collapsed
        LRec.Visibility = Visibility.Collapsed
        CmdAutoRec.Visibility = Visibility.Collapsed
        LAutoRec.Visibility = Visibility.Collapsed

    End Sub


    ''' <summary>
    ''' Deletes every file recorded for the item, writes a log entry, then removes the whole tile,
    ''' which is the parent Grid of the delete button.
    ''' </summary>
    Private Sub CmdPicDelete_Click(sender As Object, e As RoutedEventArgs)
        Dim BT As Button = CType(sender, Button)
        Dim ID As ThumItemClass = CType(BT.Tag, ThumItemClass)
        NFil.FileDelete(ID.Filename)
        NFil.FileDelete(ID.tFilename)
        NFil.FileDelete(ID.t5Filename)
        NFil.FileDelete(ID.vFilename)
        NFil.FileDelete(ID.xFilename)
        gr.SetLog("DeltalExplorer", KI.KaruteNo, KI.KanjyaMei, "(削除)" & ID.Filename)
        IL.Children.Remove(BT.Parent)
    End Sub
    Private Sub WinVCapture_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Closing while recording is refused, so the AVI is not torn down mid-write.
        If NowRecording = True Then
            e.Cancel = True
            Exit Sub
        End If
        Acs.Visibility = Visibility.Visible
        tStatus.Text = "終了処理中です"
        DoEvents()

        ' The controls are stopped and disposed before their hosts; failures while disposing the
        ' hosts are ignored.
        If CC IsNot Nothing Then
            CC.StopCapture()
            CC.Preview = False
            CC.Dispose()
        End If

        If PC IsNot Nothing Then
            PC.Stop()
            PC.Dispose()
        End If


        Try
            If CCHost IsNot Nothing Then
                CCHost.Dispose()
                CCHost = Nothing
            End If
        Catch ex As Exception

        End Try
        Try
            If PCHost IsNot Nothing Then
                PCHost.Dispose()
                PCHost = Nothing
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Nested frame that returns once a background-priority operation runs, so pending render work
    ''' at higher priority is done first. Callers use it before long calls so the status overlay
    ''' shows.
    ''' </summary>
    Sub DoEvents()
        Try
            ' 新しいディスパッチャフレームを作成する。
            Dim NewFrame As New System.Windows.Threading.DispatcherFrame()

            ' 現在のディスパッチャのバックグラウンドオペレーションを作成する
            ' デリゲート ExitFrames を実行する。
            System.Windows.Threading.Dispatcher.CurrentDispatcher.BeginInvoke( _
              System.Windows.Threading.DispatcherPriority.Background, New System.Windows.Threading.DispatcherOperationCallback(AddressOf ExitFrames), NewFrame)

            ' デリゲート ExitFrames が Continue プロパティを false に設定してフレームを終了するまでフレームを保留する。
            System.Windows.Threading.Dispatcher.PushFrame(NewFrame)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Ends the frame pushed by DoEvents.
    ''' </summary>
    Function ExitFrames( _
       ByVal f As Object) As Object
        CType(f, System.Windows.Threading.DispatcherFrame).Continue = False

        Return Nothing
    End Function

    Private Sub CmdClose_Click(sender As Object, e As RoutedEventArgs) Handles CmdClose.Click
        Me.Close()
    End Sub

    Private Sub WinVCapture_PreviewKeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.PreviewKeyDown
        ' F3 and F5 both take a still by calling the handler directly; the handler doesn't use
        ' sender or e.
        If e.Key = Input.Key.F3 Or e.Key = Input.Key.F5 Then
            CmdCapture_Click(Nothing, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Clicking the video toggles between pause and play.
    ''' </summary>
    Private Sub PC_Click(sender As Object, e As EventArgs) Handles PC.Click
        If PC.State = PlayState.Running Then
            PC.Pause()
        ElseIf PC.State = PlayState.Paused Then
            PC.Run()
            Acs.Visibility = Visibility.Collapsed
        End If

    End Sub
End Class
