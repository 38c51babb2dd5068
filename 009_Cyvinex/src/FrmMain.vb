' Records still images and video clips from a capture device into a patient's folder, and shows
' saved items as thumbnails for viewing or playback. FrmMain_Load reads the command-line options
' (-c, -d, -v) and the registry settings. It then shows the PlayCtrl when -v files were given, or
' else starts a camera preview through SetCamera. Each capture or recording writes a
' timestamp-named JPEG, an XML ImageInfomation record and two thumbnails, then adds a list item
' through PictureAdd and appends the XML path to sXInfo. A recording ends through CmdRec_Click,
' T5S_Tick or Ril_SelectedIndexChanged, and each of them copies a cached temp file to its target
' when CasheFlg is set. NowRecording is the shared state that blocks closing and decides whether
' those stop paths act; on close, DE.exe may be started with the collected paths.
Imports Leadtools.Multimedia
Imports Leadtools.Multimedia.Common
Imports Leadtools.Codecs

Public Class FrmMain
    ''' <summary>
    ''' XML paths of items saved in this session. Recording and CmdCapture_Click append to it,
    ''' CmdDelete_Click removes from it, and FrmMain_FormClosing passes each entry as a quoted /x
    ''' argument.
    ''' </summary>
    Public sXInfo As New List(Of String)
    ''' <summary>
    ''' Set True after any successful still capture or recording start; at close it decides whether
    ''' a second DE.exe launch with /k is made.
    ''' </summary>
    Public TpNewFlg As Boolean = False
    ''' <summary>
    ''' Read only at close: when True, the second launch gets /r /k without any /x paths.
    ''' </summary>
    Private TpAllNewFlg As Boolean = False

    ''' <summary>
    ''' Only called with SND_ASYNC and a module handle of 0, so the capture sound plays without
    ''' holding up the click handler.
    ''' </summary>
    Private Declare Function PlaySound Lib "winmm.dll" Alias "PlaySoundA" (ByVal lpszName As String, ByVal hModule As Integer, ByVal dwFlags As Integer) As Integer
    Private Const SND_ASYNC As Integer = 1
    Private Const INFINITE As Integer = &HFFFF

    Private _SoundFlg As Boolean
    Private _AutoStop As Boolean
    ''' <summary>
    ''' Created in FrmMain_Load and disposed in FrmMain_FormClosing; most handlers use it without a
    ''' null check.
    ''' </summary>
    Friend WithEvents CC As CaptureCtrl
    Friend WithEvents PC As PlayCtrl
    ''' <summary>
    ''' T5S ends an automatic recording after VIDEO_TIME seconds; TAuto ends any recording after
    ''' 300000 ms when AutoStop is on. T5S_Tick handles both.
    ''' </summary>
    Friend WithEvents T5S As New Timer
    Friend WithEvents TAuto As New Timer
    Friend WithEvents TFirst As New Timer
    ''' <summary>
    ''' True from a successful Recording call until one of the three stop paths runs; while True,
    ''' the form refuses to close.
    ''' </summary>
    Private NowRecording As Boolean = False
    ''' <summary>
    ''' True when -v files were passed or a list item is selected; it picks whether CC or PC is
    ''' shown.
    ''' </summary>
    Private _PlayMode As Boolean
    ''' <summary>
    ''' 1 selects the "1" registry suffix and channel icon; any other value is treated as channel 2
    ''' by SetCamera and SetC.
    ''' </summary>
    Private _Device As Integer = 1
    Public Property SoundFlg As Boolean
        Set(ByVal value As Boolean)
            _SoundFlg = value
        End Set
        Get
            Return _SoundFlg
        End Get
    End Property
    Public Property AutoStop As Boolean
        Set(ByVal value As Boolean)
            _AutoStop = value
        End Set
        Get
            Return _AutoStop
        End Get
    End Property

    Public Property PlayMode As Boolean
        Set(ByVal value As Boolean)
            _PlayMode = value
        End Set
        Get
            Return _PlayMode
        End Get
    End Property

    Public Property Device As Integer
        Set(ByVal value As Integer)
            _Device = value
        End Set
        Get
            Return _Device
        End Get
    End Property
    ''' <summary>
    ''' From CAMERA_LOCAL_CASHE; when True the clip is recorded to tmpFile and copied to targetFile
    ''' when recording stops.
    ''' </summary>
    Private CasheFlg As Boolean = False
    ''' <summary>
    ''' tmpFile and targetFile are set by Recording and cleared only after a successful copy; after
    ''' a failed copy they keep their values, so the message can name the temp file.
    ''' </summary>
    Private tmpFile As String
    Private targetFile As String
    ''' <summary>
    ''' From the DEBUG registry value; when True, the recording target path is shown before capture
    ''' starts.
    ''' </summary>
    Private DebugMode As Boolean = False
    ''' <summary>
    ''' _BS is read from this instance once, at field initialisation, so replacing gr through its
    ''' setter does not change BS.
    ''' </summary>
    Private _gr As New GlobalRegistry(False, True, False, False)
    Private _BS As BaseSettingInfo = _gr.BS

    Public Property gr As GlobalRegistry
        Set(ByVal value As GlobalRegistry)
            _gr = value
        End Set
        Get
            Return _gr
        End Get
    End Property

    Public Property BS As BaseSettingInfo
        Set(ByVal value As BaseSettingInfo)
            _BS = value
        End Set
        Get
            Return _BS
        End Get
    End Property

    Private _KI As KanjyaItem
    Public Property KI As KanjyaItem
        Set(ByVal value As KanjyaItem)
            _KI = value
        End Set
        Get
            Return _KI
        End Get
    End Property

    Private _Codec As New RasterCodecs
    Public Property Codec As RasterCodecs
        Set(ByVal value As RasterCodecs)
            _Codec = value
        End Set
        Get
            Return _Codec
        End Get
    End Property

    ''' <summary>
    ''' Filled from -v arguments; FrmMain_Load completes each entry's paths and adds it to the list.
    ''' </summary>
    Private _PlayList As New List(Of ThumItemClass)
    Public Property PlayList As List(Of ThumItemClass)
        Set(ByVal value As List(Of ThumItemClass))
            _PlayList = value
        End Set
        Get
            Return _PlayList
        End Get
    End Property
    ''' <summary>
    ''' Closing is cancelled while recording, so a clip is never left open. Otherwise both media
    ''' controls are stopped and disposed before any hand-off.
    ''' </summary>
    Private Sub FrmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If NowRecording Then
            e.Cancel = True
            Exit Sub
        End If
        If CC IsNot Nothing Then
            CC.StopCapture()
            CC.Preview = False
            CC.Dispose()
        End If
        If PC IsNot Nothing Then
            PC.Stop()
            PC.Dispose()
        End If
        ' A hand-off is attempted only when the list holds items, including those loaded from -v.
        If Ril.Items.Count > 0 Then
            Dim ExistsDE As Boolean = False
            ' Any process with the exact name "de" counts. ProcessName can throw for a process
            ' that has exited, so each lookup is wrapped on its own.
            Dim ps As Process() = Process.GetProcesses()
            For Each t As Process In ps
                Try
                    If t.ProcessName = "de" Then
                        ExistsDE = True
                    End If
                Catch ex As Exception

                End Try
            Next
            If ExistsDE Then
                ' The plain /r launch always runs first. A second launch follows, for example "/r
                ' /k 123 /x "a.xml" /x "b.xml"" for KaruteNo 123 and two new items. When TpNewFlg
                ' is False, no second launch is made.
                Process.Start(System.IO.Path.Combine(Application.StartupPath, "DE.exe"), "/r")
                If TpAllNewFlg Then
                    Process.Start(System.IO.Path.Combine(Application.StartupPath, "DE.exe"), "/r /k " & KI.KaruteNo)
                Else
                    If TpNewFlg Then
                        If sXInfo.Count = 0 Then
                            Process.Start(System.IO.Path.Combine(Application.StartupPath, "DE.exe"), "/r /k " & KI.KaruteNo)
                        Else
                            Dim aSt As String = "/r /k " & KI.KaruteNo
                            For Each sx As String In sXInfo
                                aSt &= " /x " & Chr(34) & sx & Chr(34)
                            Next
                            Process.Start(System.IO.Path.Combine(Application.StartupPath, "DE.exe"), aSt)

                        End If
                    End If
                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' Keys act only while their button is visible, so F3, F5 and F7 can't start a capture or a
    ''' recording while the button is hidden.
    ''' </summary>
    Private Sub FrmMain_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F3 Or e.KeyCode = Keys.F5 Then
            If CmdCapture.Visible Then CmdCapture.PerformClick()
        ElseIf e.KeyCode = Keys.F7 Then
            If CmdRec.Visible Then CmdRec.PerformClick()
        End If
    End Sub
    Private Sub FrmMain_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Index 0 is the executable path, so options are scanned from index 1. Each option takes
        ' the following argument as its value, for example "-c 123 -d 2 -v clip.avi".
        Dim parameters() As String = System.Environment.GetCommandLineArgs()
        If parameters.Length > 1 Then
            For n As Integer = 1 To parameters.Length - 1
                Dim param As String = StrConv(parameters(n), VbStrConv.Lowercase)
                Select Case param
                    Case "-c", "/c"
                        ' The value is read only when another argument follows. A non-numeric -d
                        ' value makes CInt throw.
                        If parameters.Length > n + 1 Then
                            ' KI is read without a null check further down, so startup relies on
                            ' -c being supplied.
                            _KI = gr.GetKanjya(parameters(n + 1), False)
                        End If
                    Case "-d", "/d"
                        If parameters.Length > n + 1 Then
                            _Device = CInt(parameters(n + 1))
                        End If
                    Case "-v", "/v"
                        If parameters.Length > n + 1 Then
                            _PlayList.Add(New ThumItemClass(parameters(n + 1)))
                        End If
                End Select
            Next
        End If
        If _PlayList.Count > 0 Then
            PlayMode = True
        End If


        ' The capture buttons stay hidden until SetCamera succeeds.
        CmdCapture.Visible = False
        CmdRec.Visible = False
        CmdAutoRec.Visible = False
        CmdVideo.Visible = False

        PC = New PlayCtrl
        PC.VideoWindowSizeMode = SizeMode.Stretch
        PC.Dock = DockStyle.Fill
        PC.BackColor = ColorTranslator.FromHtml("#363947")
        CC = New CaptureCtrl
        CC.VideoWindowSizeMode = SizeMode.Stretch
        CC.BackColor = ColorTranslator.FromHtml("#363947")
        CC.Dock = DockStyle.Fill
        Riv.Dock = DockStyle.Fill
        ' Both controls fill the same panel; later code switches between them only through
        ' Visible.
        Sp3.Panel1.Controls.Add(PC)
        Sp3.Panel1.Controls.Add(CC)
        TB.Enabled = False
        ' Sets the channel icon for the Device given by -d before the camera is opened.
        SetC()
        ' Sound and auto stop default to on; local cache and debug default to off. Sound, auto stop and
        ' the clip length are the settings dialog's, under HKCU Software\Cyvinex\DE\Temp.
        Dim Temp As Microsoft.Win32.RegistryKey = gr.regkey2.CreateSubKey("Temp")
        ' GetValue returns Object, so each comparison with 1 is late-bound; a missing value uses
        ' the default shown.
        If Temp.GetValue("VIDEO_SOUND", 1) = 1 Then
            SoundFlg = True
        End If
        If Temp.GetValue("VIDEO_AUTO_STOP", 1) = 1 Then
            AutoStop = True
        End If
        If gr.regkey.GetValue("CAMERA_LOCAL_CASHE", 0) = 1 Then
            CasheFlg = True
        End If
        If gr.regkey.GetValue("DEBUG", 0) = 1 Then
            DebugMode = True
        End If

        ' VIDEO_TIME is in seconds: the default of 5 gives 5000 ms for T5S.
        T5S.Interval = Temp.GetValue("VIDEO_TIME", 5) * 1000
        TAuto.Interval = 300000
        TFirst.Interval = 1000

        PC.VideoWindowSizeMode = SizeMode.Stretch
        tKanjya.Text = KI.KaruteNo & " " & KI.KanjyaMei & " " & KI.SexName & " "
        ' Comparing a DateTime with Nothing compares it with its default value, so an unset birth
        ' date adds no age text.
        If KI.Tanjyobi <> Nothing Then
            tKanjya.Text &= KI.Nenrei & "才(" & KI.Tanjyobi.ToString("yyyy/MM/dd") & ")"
        End If
        If KI.TantoIshi <> "" And Not KI.TantoEiseishi = "" Then
            tKanjya.Text &= "　担当Dr:" & KI.TantoIshi & " / 担当DH:" & KI.TantoEiseishi
        ElseIf KI.TantoIshi <> "" Then
            tKanjya.Text &= "　担当Dr:" & KI.TantoIshi
        ElseIf KI.TantoEiseishi <> "" Then
            tKanjya.Text &= "　担当DH:" & KI.TantoEiseishi
        End If
        If PlayList IsNot Nothing Then
            For Each sx As ThumItemClass In PlayList
                ' The still, XML and thumbnail paths are derived from the video path: "dir\x.avi"
                ' gives "dir\x.jpg" and "dir\x.xml". The XML must load, because its ImageDate is
                ' read without a check.
                sx.Filename = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(sx.vFilename), System.IO.Path.GetFileNameWithoutExtension(sx.vFilename) & ".jpg")
                sx.xFilename = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(sx.vFilename), System.IO.Path.GetFileNameWithoutExtension(sx.vFilename) & ".xml")
                sx.tFilename = MakeThumbnail.GetThumFileName(sx.Filename)
                sx.t5Filename = MakeThumbnail.GetThumFileName500(sx.Filename)
                Dim iimg As ImageInfomation = GlobalRegistry.NXmlClass.LoadXmlClass(sx.xFilename, GetType(ImageInfomation))
                sx.Satsueibi = iimg.ImageDate
                PictureAdd(sx)
            Next
        End If
        ' In play mode the camera is never opened; otherwise CC shows a preview, unless
        ' CAMERA_NO_CONNECT is set.
        If PlayMode Then
            CC.Visible = False
            PC.Visible = True
            TB.Enabled = True
            Riv.Visible = False
        Else
            CC.Visible = True
            PC.Visible = False
            TB.Enabled = False
            Riv.Visible = False
            If gr.regkey.GetValue("CAMERA_NO_CONNECT", 0) = 0 Then
                If CC Is Nothing Then
                    SetCamera()

                ElseIf CC.VideoDevices.Count > 0 Then
                    SetCamera()
                Else
                    CmdCapture.Visible = False
                    CmdRec.Visible = False
                    CmdAutoRec.Visible = False
                    CmdVideo.Visible = False
                    MessageBox.Show("カメラデバイスが１台もありません")
                End If

            End If
        End If

    End Sub

    Private Sub FrmMain_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        ' The division gives Doubles, and the assignment rounds them: with Sp1 1000 wide and
        ' PnlHeader 300 wide, Left becomes 350.
        PnlHeader.Left = (Sp1.Width / 2) - (PnlHeader.Width / 2)
    End Sub


    Private Sub SetC()
        If Device = 1 Then
            CmdC1.Image = My.Resources.nav_ch1
        Else
            CmdC1.Image = My.Resources.nav_ch2
        End If
    End Sub
    ''' <summary>
    ''' One list entry. Filename is the JPEG, xFilename the XML record, and tFilename and t5Filename
    ''' the thumbnails. vFilename is set only for video items; an unset vFilename equals "" in VB
    ''' comparisons, so those items are handled as stills.
    ''' </summary>
    Class ThumItemClass
        Public Property Filename As String
        Public Property xFilename As String
        Public Property vFilename As String
        Public Property tFilename As String
        Public Property t5Filename As String
        Public Property Img As Image
        Public Property Meisyo As String
        Public Property Satsueibi As DateTime

        Public Sub New()
        End Sub
        Public Sub New(v As String)
            vFilename = v
        End Sub
    End Class
    ''' <summary>
    ''' Returns to the camera view and opens the settings dialog modally with the same CC. SetCamera
    ''' then reapplies whatever the dialog saved.
    ''' </summary>
    Private Sub CmdSetting_Click(sender As Object, e As EventArgs) Handles CmdSetting.Click
        Ril.SelectAll(False)
        PlayMode = False
        CC.Visible = True
        PC.Visible = False
        Riv.Visible = False
        TB.Enabled = False
        Dim sw As New FrmSetting()
        sw.MWindow = Me
        sw.CC = CC
        sw.ShowDialog()
        sw.Owner = Me
        SetCamera()

    End Sub
    ''' <summary>
    ''' Reads per-channel settings from HKCU Software\Cyvinex\DE\Temp, with suffix 1 or 2 by
    ''' Device. Each value is an index into the matching CC list. A missing key or camera gives -1
    ''' and returns False; an index past the list end throws and also returns False.
    ''' </summary>
    Private Function SetCamera() As Boolean
        ' These start at 0, so when the Temp key is absent, index 0 of each list is applied
        ' instead of -1.
        Dim VIDEO_CAMERA As Integer
        Dim VIDEO_SUBTYPE As Integer
        Dim VIDEO_SIZE As Integer
        Dim VIDEO_PORT As Integer
        Dim Flg As Boolean = False
        Using rkey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Cyvinex\DE\Temp")
            If rkey IsNot Nothing Then
                If Device = 1 Then
                    VIDEO_CAMERA = CInt(rkey.GetValue("VIDEO_CAMERA1", "-1"))
                    VIDEO_SUBTYPE = CInt(rkey.GetValue("VIDEO_SUBTYPE1", "-1"))
                    VIDEO_SIZE = CInt(rkey.GetValue("VIDEO_SIZE1", "-1"))
                    VIDEO_PORT = CInt(rkey.GetValue("VIDEO_PORT1", "-1"))
                Else
                    VIDEO_CAMERA = CInt(rkey.GetValue("VIDEO_CAMERA2", "-1"))
                    VIDEO_SUBTYPE = CInt(rkey.GetValue("VIDEO_SUBTYPE2", "-1"))
                    VIDEO_SIZE = CInt(rkey.GetValue("VIDEO_SIZE2", "-1"))
                    VIDEO_PORT = CInt(rkey.GetValue("VIDEO_PORT2", "-1"))
                End If
                rkey.Close()
            End If
        End Using
        If VIDEO_CAMERA < 0 Then
            Flg = False
        Else
            Try


                ' An index past a list's end throws: VIDEO_SIZE 5 with three sizes lands in the
                ' Catch. With "x And y AndAlso z", z is evaluated only when both x and y are True,
                ' so -1 or an empty list skips the lookup.
                If VIDEO_CAMERA > -1 AndAlso Not CC.VideoDevices(VIDEO_CAMERA).Selected Then
                    CC.VideoDevices(VIDEO_CAMERA).Selected = True
                End If
                If VIDEO_PORT > -1 And CC.VideoInputs.Count > 0 AndAlso Not CC.VideoInputs(VIDEO_PORT).Selected Then
                    CC.VideoInputs(VIDEO_PORT).Selected = True
                End If
                If VIDEO_SUBTYPE > -1 And CC.VideoCaptureSubTypes.Count > 0 AndAlso Not CC.VideoCaptureSubTypes(VIDEO_SUBTYPE).Selected Then
                    CC.VideoCaptureSubTypes(VIDEO_SUBTYPE).Selected = True
                End If
                If VIDEO_SIZE > -1 And CC.VideoCaptureSizes.Count > 0 AndAlso Not CC.VideoCaptureSizes(VIDEO_SIZE).Selected Then
                    CC.VideoCaptureSizes(VIDEO_SIZE).Selected = True
                End If
                ' The MJPEG compressor is always chosen before the preview starts.
                CC.VideoCompressors.MJpeg.Selected = True
                CC.Preview = True
                CC.StartCapture(CaptureMode.Preview)
                Flg = True
            Catch ex As Exception
                Flg = False
            End Try
        End If
        If Flg Then
            CmdCapture.Visible = True
            CmdRec.Visible = True
            CmdAutoRec.Visible = True
            CmdVideo.Visible = True

        Else
            CmdCapture.Visible = False
            CmdRec.Visible = False
            CmdAutoRec.Visible = False
            CmdVideo.Visible = False
            ' Clearing the selection to -1 is what makes CmdVideo_Click retry SetCamera later.
            If CC IsNot Nothing AndAlso Not CC.IsDisposed Then
                CC.VideoDevices.Selection = -1
            End If
        End If
        Return Flg
    End Function
    Private Function Recording() As Boolean
        ' The name stem is 14 date-time digits plus 3 millisecond digits, so the names sort by
        ' time. The JPEG, AVI and XML share the stem; the thumbnails go under the Thumbnail and
        ' Thumbnail500 subfolders.
        Dim NowD As DateTime = Now
        Dim vpath As String = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "Video")
        Dim vfilename As String = NowD.ToString("yyyyMMddHHmmss") & String.Format("{0:D3}", NowD.Millisecond)
        Dim filename As String = NFil.GetFullPath(vpath, vfilename & ".jpg")
        Dim vFileName2 As String = NFil.GetFullPath(vpath, vfilename & ".avi")
        Dim xfilename As String = NFil.GetFullPath(vpath, vfilename & ".xml")
        Dim t5filename As String = NFil.GetFullPath(vpath, "Thumbnail500\" & vfilename & ".jpg")
        Dim thumbfilename As String = NFil.GetFullPath(vpath, "Thumbnail\" & vfilename & ".jpg")

        ' A failed folder creation is ignored here; the still save below then fails into the
        ' Catch.
        If Not NFol.FolderExt(vpath) Then
            Try
                IO.Directory.CreateDirectory(vpath)
            Catch ex As Exception

            End Try

        End If
        Try
            ' The clip's list image is a still grabbed before recording starts; it is reloaded so
            ' it can be drawn on.
            CC.SaveStillBitmap(filename, StillFormatType.Jpeg, 100, 0, 5000)
            Dim im As Leadtools.RasterImage = Codec.Load(filename)
            If im Is Nothing Then
                MessageBox.Show("エラーが発生し、保存できませんでした")
                Return False
            Else
                ' Draws bands along the top and bottom edges. For a 640×480 image: a 48-pixel
                ' black line at y 24 and at y 456, and ten 32×29 white rectangles at x 0, 64, …
                ' 576 and y 10 and 442.
                Using g As New Leadtools.Drawing.RasterImageGdiPlusGraphicsContainer(im)
                    Dim p As New Pen(Brushes.Black, im.ImageHeight / 10)
                    g.Graphics.DrawLine(p, 0, CSng(im.Height * 0.05), im.Width, CSng(im.Height * 0.05))
                    g.Graphics.DrawLine(p, 0, CSng(im.Height * 0.95), im.Width, CSng(im.Height * 0.95))
                    Dim r As New Rectangle
                    For i As Integer = 0 To 9
                        r.Width = im.Width * 0.05
                        r.Height = im.Height * 0.06
                        r.X = im.Width * i / 10
                        r.Y = im.Height * 0.02
                        g.Graphics.FillRectangle(Brushes.White, r)
                        r.Y = im.Height * 0.92
                        g.Graphics.FillRectangle(Brushes.White, r)

                    Next
                    p.Dispose()
                End Using
            End If

            ' Overwrites the same JPEG with the marked image, so the thumbnails made below include
            ' the bands.
            Codec.Save(im, filename, Leadtools.RasterImageFormat.Jpeg, 24)
            im.Dispose()
            ' ImageDate holds only today's date, and SourceFile names the AVI relative to the
            ' XML's folder.
            Dim ImgInfo As New ImageInfomation
            ImgInfo.ExeID = ExeIDEnum.Video
            ImgInfo.ID = vfilename
            ImgInfo.ImageDate = Today
            ImgInfo.ImageType = ImageTypeEnum.Video
            ImgInfo.SourceFile = vfilename & ".avi"
            ImgInfo.KNo = KI.KaruteNo
            GlobalRegistry.NXmlClass.SaveXmlClass(xfilename, ImgInfo, GetType(ImageInfomation), False, gr)
            MakeThumbnail.GetThumImage(filename, thumbfilename)
            MakeThumbnail.GetThumImage500(filename, t5filename)

            Dim TI As New ThumItemClass
            TI.Filename = filename
            TI.t5Filename = t5filename
            TI.tFilename = thumbfilename
            TI.xFilename = xfilename
            TI.vFilename = vFileName2
            TI.Meisyo = NowD.ToString("HH:mm:ss")

            PictureAdd(TI)
            gr.SetLog("DeltalExplorer", KI.KaruteNo, KI.KanjyaMei, "(ビデオ録画)" & filename, 0, Date.MinValue, "")
            sXInfo.Add(xfilename)
            TpNewFlg = True
            ' Preview has to stop before the control is switched to record-to-file.
            CC.StopCapture()

            If CasheFlg Then
                ' GetTempFileName creates an empty file; ".mp4" is added to its name and the empty
                ' file is deleted, so only the new name is used. The container is still set to AVI
                ' below.
                Dim tmpBase As String = System.IO.Path.GetTempFileName
                tmpFile = tmpBase & ".mp4"
                System.IO.File.Delete(tmpBase)
                targetFile = vFileName2
                If DebugMode Then
                    MessageBox.Show(tmpFile)
                End If
                CC.TargetFile = tmpFile
            Else
                If DebugMode Then
                    MessageBox.Show(vFileName2)
                End If
                CC.TargetFile = vFileName2
            End If

            CC.TargetFormat = TargetFormatType.Avi
            CC.StartCapture(CaptureMode.RecordToFile)

            ' TAuto is armed only when AutoStop is on; CmdAutoRec_Click arms T5S itself.
            If AutoStop Then TAuto.Enabled = True
            NowRecording = True
        Catch ex As Exception
            MessageBox.Show("エラーが発生し、保存できませんでした")
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' A Selection of -1 means the last SetCamera failed, so it is retried; otherwise the buttons
    ''' are simply shown again. The camera view is then restored.
    ''' </summary>
    Private Sub CmdVideo_Click(sender As Object, e As EventArgs) Handles CmdVideo.Click
        If CC Is Nothing Then

            SetCamera()


        ElseIf CC.VideoDevices.Selection = -1 Then
            SetCamera()
        Else
            CmdCapture.Visible = True
            CmdRec.Visible = True
            CmdAutoRec.Visible = True
            CmdVideo.Visible = True
        End If
        Ril.SelectAll(False)
        PlayMode = False

        CC.Visible = True
        PC.Visible = False
        Riv.Visible = False
        TB.Enabled = False
    End Sub

    ''' <summary>
    ''' Toggles recording. Stopping restarts the preview before copying the cached file, then
    ''' restores the buttons hidden during recording and disarms T5S.
    ''' </summary>
    Private Sub CmdRec_Click(sender As Object, e As EventArgs) Handles CmdRec.Click
        If NowRecording = True Then
            CC.StopCapture()
            CC.StartCapture(CaptureMode.Preview)
            ' File.Exists is called only when caching is on and tmpFile is non-empty.
            If CasheFlg And tmpFile <> "" AndAlso System.IO.File.Exists(tmpFile) And targetFile <> "" Then
                If NFil.FileCopy(tmpFile, targetFile, False) Then
                    NFil.FileDelete(tmpFile)
                    tmpFile = ""
                    targetFile = ""
                Else
                    MessageBox.Show("原因不明のエラーがによりファイルコピーが出来ませんでした" & vbCrLf &
                                    "動画ファイルは" & tmpFile & "です。" & vbCrLf &
                                    "ご自身でコピーしてください")
                End If
            End If
            CmdRec.Text = "録画"
            CmdVideo.Visible = True

            CmdCapture.Visible = True

            CmdAutoRec.Visible = True
            CmdSetting.Visible = True
            CmdC1.Visible = True
            CmdClose.Visible = True
            NowRecording = False
            T5S.Enabled = False
        Else
            ' The buttons and caption switch to the recording layout even when Recording fails.
            If Not Recording Then
                CC.StopCapture()
                CC.StartCapture(CaptureMode.Preview)
            End If
            CmdVideo.Visible = False

            CmdSetting.Visible = False
            CmdCapture.Visible = False
            CmdAutoRec.Visible = False
            CmdC1.Visible = False
            CmdClose.Visible = False
            CmdRec.Text = "録画停止"
        End If
    End Sub

    ''' <summary>
    ''' Starts a recording only when none is running and arms T5S, so T5S_Tick ends it after
    ''' VIDEO_TIME; CmdRec stays visible to stop it early.
    ''' </summary>
    Private Sub CmdAutoRec_Click(sender As Object, e As EventArgs) Handles CmdAutoRec.Click
        If NowRecording = False Then
            If Not Recording Then
                CC.StopCapture()
                CC.StartCapture(CaptureMode.Preview)
            End If
            T5S.Enabled = True
            CmdVideo.Visible = False

            CmdSetting.Visible = False
            CmdCapture.Visible = False
            CmdAutoRec.Visible = False
            CmdC1.Visible = False
            CmdClose.Visible = False

            CmdRec.Text = "録画停止"
        End If
    End Sub
    ''' <summary>
    ''' When the thumbnail is missing, it is made at the path GetThumFileName gives, but tFilename
    ''' is what gets loaded. The two must match, as they do for items built in FrmMain_Load.
    ''' </summary>
    Private Sub PictureAdd(Item As ThumItemClass)
        Dim Ri As Leadtools.WinForms.RasterImageListItem

        Ri = New Leadtools.WinForms.RasterImageListItem
        If NFil.FileExt(Item.tFilename) Then

        Else
            MakeThumbnail.GetThumImage(Item.Filename, MakeThumbnail.GetThumFileName(Item.Filename))
        End If

        Dim im As Leadtools.RasterImage
        im = Codec.Load(Item.tFilename)
        Ri.Image = im
        ' The entry is kept in Tag; the selection, capture and delete handlers cast it back.
        Ri.Tag = Item
        Ri.Text = Item.Meisyo

        Ril.Items.Add(Ri)
    End Sub
    ''' <summary>
    ''' Saves a still into the STILL folder, taken from PC while a file is playing and from CC
    ''' otherwise, then records and lists it like Recording does.
    ''' </summary>
    Private Sub CmdCapture_Click(sender As Object, e As EventArgs) Handles CmdCapture.Click
        Dim NowD As DateTime = Now

        Dim vpath As String = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "STILL")


        Dim vfilename As String = NowD.ToString("yyyyMMddHHmmss") & String.Format("{0:D3}", NowD.Millisecond)
        Dim filename As String = NFil.GetFullPath(vpath, vfilename & ".jpg")
        Dim xfilename As String = NFil.GetFullPath(vpath, vfilename & ".xml")
        Dim t5filename As String = NFil.GetFullPath(vpath, "Thumbnail500\" & vfilename & ".jpg")
        Dim thumbfilename As String = NFil.GetFullPath(vpath, "Thumbnail\" & vfilename & ".jpg")


        If Not NFol.FolderExt(vpath) Then
            Try
                IO.Directory.CreateDirectory(vpath)
            Catch ex As Exception

            End Try

        End If
        Try
            Dim ImgInfo As New ImageInfomation
            ' The first grab's error is ignored; success is judged only by whether the file
            ' exists.
            If PC.Visible Then
                Try
                    Codec.Save(Leadtools.Drawing.RasterImageConverter.ConvertFromImage(PC.GetStillImage(-1), Leadtools.Drawing.ConvertFromImageOptions.None), filename, Leadtools.RasterImageFormat.Jpeg, 24)
                Catch ex As Exception

                End Try
                If NFil.FileExt(filename) = False Then
                    ' Second attempt: switch StillTap to FirstFrame, seek back to the same
                    ' position, and grab again. If there is still no file, the throw sends control
                    ' to the outer error message.
                    Dim TP As Integer = PC.CurrentTrackingPosition
                    Try
                        PC.StillTap = PlayStillTap.FirstFrame
                        PC.CurrentTrackingPosition = TP
                        Codec.Save(Leadtools.Drawing.RasterImageConverter.ConvertFromImage(PC.GetStillImage(-1), Leadtools.Drawing.ConvertFromImageOptions.None), filename, Leadtools.RasterImageFormat.Jpeg, 24)

                    Catch ex As Exception

                    End Try
                End If

                If NFil.FileExt(filename) = False Then
                    Throw New Exception
                End If
                ' A frame taken from a listed item keeps that item's Satsueibi as its date. Items
                ' without one, such as those recorded in this session, get today's date.
                If Ril.SelectedItems.Count > 0 Then
                    Dim InfoItem As ThumItemClass = Ril.SelectedItems(0).Tag
                    If InfoItem.Satsueibi <> Nothing Then
                        ImgInfo.ImageDate = InfoItem.Satsueibi
                    Else
                        ImgInfo.ImageDate = Today
                    End If
                Else
                    ImgInfo.ImageDate = Today
                End If
                ' Resumes playback if it is left paused.
                If PC.State = PlayState.Paused Then
                    PC.Run()
                End If
            Else

                Try
                    Codec.Save(Leadtools.Drawing.RasterImageConverter.ConvertFromImage(CC.GetStillImage(-1), Leadtools.Drawing.ConvertFromImageOptions.None), filename, Leadtools.RasterImageFormat.Jpeg, 24)
                Catch ex As Exception

                End Try
                ' The camera grab falls back to SaveStillBitmap when GetStillImage produced no
                ' file.
                If NFil.FileExt(filename) = False Then
                    CC.SaveStillBitmap(filename, StillFormatType.Jpeg, 100, 0, 5000)
                End If
                ImgInfo.ImageDate = Today
            End If

            ImgInfo.ExeID = ExeIDEnum.Picture
            ImgInfo.ID = vfilename
            ImgInfo.ImageType = ImageTypeEnum.IntraOral
            ImgInfo.KNo = KI.KaruteNo

            GlobalRegistry.NXmlClass.SaveXmlClass(xfilename, ImgInfo, GetType(ImageInfomation), False, gr)
            MakeThumbnail.GetThumImage(filename, thumbfilename)
            MakeThumbnail.GetThumImage500(filename, t5filename)

            Dim Item As New ThumItemClass
            Item.Filename = filename
            Item.t5Filename = t5filename
            Item.tFilename = thumbfilename
            Item.xFilename = xfilename
            Item.Meisyo = NowD.ToString("HH:mm:ss")

            PictureAdd(Item)
            gr.SetLog("DeltalExplorer", KI.KaruteNo, KI.KanjyaMei, "(ビデオ静止画取得)" & filename, 0, Date.MinValue, "")
            sXInfo.Add(xfilename)
            TpNewFlg = True

            ' The sound plays only after everything is saved. Any exception here is ignored, so
            ' sound problems never turn a saved capture into an error.
            If SoundFlg Then
                Try
                    Dim soundFile As String = System.IO.Path.Combine(Application.StartupPath, "Sound\movie.wav")
                    PlaySound(soundFile, 0, SND_ASYNC)
                Catch ex As Exception

                End Try
            End If


        Catch ex As Exception
            MessageBox.Show("エラーが発生し、保存できませんでした")
        End Try
    End Sub

    Private Sub CmdClose_Click(sender As Object, e As EventArgs) Handles CmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Switches between channels 1 and 2; any value other than 1 becomes 1. The icon and camera are
    ''' then reapplied.
    ''' </summary>
    Private Sub CmdC1_Click(sender As Object, e As EventArgs) Handles CmdC1.Click
        If Device = 1 Then
            Device = 2
        Else
            Device = 1
        End If
        SetC()
        SetCamera()
    End Sub

    ''' <summary>
    ''' Ends an automatic clip after VIDEO_TIME (T5S), and with auto stop any recording after five
    ''' minutes (TAuto). One-shot: both timers are disabled first so an automatic recording is stopped once. Here
    ''' preview restarts only after the copy, while CmdRec_Click restarts it before.
    ''' </summary>
    Private Sub T5S_Tick(sender As Object, e As EventArgs) Handles T5S.Tick, TAuto.Tick
        TAuto.Enabled = False
        T5S.Enabled = False

        ' With a tick arriving after a manual stop, NowRecording is False and nothing happens.
        If NowRecording = True Then
            CC.StopCapture()
            If CasheFlg And tmpFile <> "" AndAlso System.IO.File.Exists(tmpFile) And targetFile <> "" Then
                If NFil.FileCopy(tmpFile, targetFile, False) Then
                    NFil.FileDelete(tmpFile)
                    tmpFile = ""
                    targetFile = ""
                Else
                    MessageBox.Show("原因不明のエラーがによりファイルコピーが出来ませんでした" & vbCrLf &
                                    "動画ファイルは" & tmpFile & "です。" & vbCrLf &
                                    "ご自身でコピーしてください")
                End If
            End If
            CC.StartCapture(CaptureMode.Preview)
            CmdRec.Text = "録画"
            CmdVideo.Visible = True
            CmdCapture.Visible = True
            CmdAutoRec.Visible = True
            CmdSetting.Visible = True
            CmdC1.Visible = True
            CmdClose.Visible = True
            NowRecording = False
        End If
    End Sub

    Private Sub TB_Scroll(sender As Object, e As EventArgs) Handles TB.Scroll
        ' NotAction is True only while PC_TrackingPositionChanged is writing TB.Value, so that
        ' write never seeks the player.
        If NotAction Then Exit Sub
        If PC.State <> PlayState.NotReady Then
            ' Seeks only when TB and the player differ by more than 1: position 100 with TB at 101
            ' does nothing, and with TB at 103 it seeks.
            If Math.Abs(PC.CurrentTrackingPosition - TB.Value) > 1 Then
                PC.CurrentTrackingPosition = TB.Value
            End If
        End If

    End Sub
    ''' <summary>
    ''' Clicking the video toggles between pause and run; any other state is ignored.
    ''' </summary>
    Private Sub PC_Click(sender As Object, e As EventArgs) Handles PC.Click
        If PC.State = PlayState.Running Then
            PC.Pause()
        ElseIf PC.State = PlayState.Paused Then
            PC.Run()
        End If

    End Sub
    ''' <summary>
    ''' Guard flag shared by TB_Scroll and PC_TrackingPositionChanged.
    ''' </summary>
    Private NotAction As Boolean
    Private Sub PC_TrackingPositionChanged(sender As Object, e As TrackingPositionChangedEventArgs) Handles PC.TrackingPositionChanged
        NotAction = True
        TB.Value = e.position
        NotAction = False
    End Sub

    ''' <summary>
    ''' Selecting an item first disarms both timers and ends any recording, with the same cache copy
    ''' as the other stop paths. It then shows the item: a video in PC with TB enabled, or a still
    ''' in Riv.
    ''' </summary>
    Private Sub Ril_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Ril.SelectedIndexChanged
        If Ril.SelectedItems.Count = 0 Then Exit Sub
        Dim Item As ThumItemClass = Ril.SelectedItems(0).Tag
        TAuto.Enabled = False
        T5S.Enabled = False
        If NowRecording Then
            CC.StopCapture()
            If CasheFlg And tmpFile <> "" AndAlso System.IO.File.Exists(tmpFile) And targetFile <> "" Then
                If NFil.FileCopy(tmpFile, targetFile, False) Then
                    NFil.FileDelete(tmpFile)
                    tmpFile = ""
                    targetFile = ""
                Else
                    MessageBox.Show("原因不明のエラーがによりファイルコピーが出来ませんでした" & vbCrLf &
                                    "動画ファイルは" & tmpFile & "です。" & vbCrLf &
                                    "ご自身でコピーしてください")
                End If
            End If
            CC.StartCapture(CaptureMode.Preview)
            CmdRec.Text = "録画"
            CmdSetting.Visible = True
            CmdC1.Visible = True
            CmdClose.Visible = True
            NowRecording = False
        End If
        ' The capture buttons are hidden below; CmdVideo is the way back to the camera.
        CC.Visible = False
        PlayMode = True
        If Item.vFilename <> "" Then
            PC.SourceFile = Item.vFilename
            Riv.Visible = False
            PC.Visible = True
            TB.Enabled = True
            PC.Run()
        Else
            Riv.Visible = True
            PC.Visible = False
            TB.Enabled = False
            Dim im As Leadtools.RasterImage
            im = Codec.Load(Item.Filename)
            Riv.Image = im
        End If
        CmdVideo.Visible = True

        CmdCapture.Visible = False
        CmdRec.Visible = False
        CmdAutoRec.Visible = False
    End Sub

    ''' <summary>
    ''' Deletes every file of the selected item, removes its log and hand-off entries, and removes
    ''' it from the list.
    ''' </summary>
    Private Sub CmdDelete_Click(sender As Object, e As EventArgs) Handles CmdDelete.Click
        If Ril.SelectedItems.Count = 0 Then Exit Sub
        Dim Item As ThumItemClass = Ril.SelectedItems(0).Tag
        NFil.FileDelete(Item.Filename)
        NFil.FileDelete(Item.tFilename)
        NFil.FileDelete(Item.t5Filename)
        ' For video items the player is stopped and its source reset before the video file is
        ' deleted.
        If Item.vFilename <> "" Then
            PC.Stop()
            PC.ResetSource()
        End If
        NFil.FileDelete(Item.vFilename)
        NFil.FileDelete(Item.xFilename)
        gr.SetLog("DeltalExplorer", KI.KaruteNo, KI.KanjyaMei, "(削除)" & Item.Filename, 0, Date.MinValue, "")
        ' Items loaded from -v were never in sXInfo, so Remove leaves it unchanged for them.
        sXInfo.Remove(Item.xFilename)
        Ril.Items.Remove(Ril.SelectedItems(0))
    End Sub
    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()
        ' Licensing runs right after InitializeComponent, before FrmMain_Load uses any codec or
        ' multimedia control.
        Leadtools.RasterSupport.SetLicense(NFil.GetFullPath(Application.StartupPath, "lead.lic"), "YOUR-DEVELOPER-KEY")
        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        Try
            Leadtools.Multimedia.Common.MultimediaSupport.UnlockModule("YOUR-UNLOCK-CODE-1", LockType.Demo, "YOUR-UNLOCK-PASSWORD")
            Leadtools.Multimedia.Common.MultimediaSupport.UnlockModule("YOUR-UNLOCK-CODE-2", LockType.Demo, "YOUR-UNLOCK-PASSWORD")
            Leadtools.Multimedia.Common.MultimediaSupport.UnlockModule("YOUR-UNLOCK-CODE-3", LockType.Demo, "YOUR-UNLOCK-PASSWORD")
            Leadtools.Multimedia.Common.MultimediaSupport.UnlockModule("YOUR-UNLOCK-CODE-4", LockType.Demo, "YOUR-UNLOCK-PASSWORD")
        Catch ex As Exception

        End Try
    End Sub
End Class
