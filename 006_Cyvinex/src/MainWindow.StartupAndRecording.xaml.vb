Imports System.IO
Imports System.Windows.Threading

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' The clinic licence, then the KN licence, which also gives the dictation key; the settings,
    ''' the canvas and the picture lists; the user's last tools from HKCU DE (written on Closing).
    ''' The command line (-c &lt;chart no.&gt;), and that of each later start, is read by Tim.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        AppPath = Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location)
        gr = New GlobalRegistry(False, True)
        BS = gr.BS
        If BS Is Nothing Then
            MessageBox.Show("初期設定を読めませんでした。" & vbCrLf & "初期設定が終わっていないかデータフォルダにアクセスできません")
            Environment.Exit(0)
        End If
        If gr.CheckLicense(IInfo) = False OrElse CheckLicense() = False Then
            MessageBox.Show("ライセンス登録を行ってください")
            Environment.Exit(0)
        End If
        UI = New UIHelper(gr, BS) With {.Owner = Me}
        TempFolder = Path.Combine(Path.GetTempPath(), "KarteNote")
        Directory.CreateDirectory(TempFolder)
        DebugFlg = gr.regkey.GetValue("DEBUG", 0) = 1
        If DebugFlg Then
            LogFile = Path.Combine(gr.GetBaseFolder(), "LOG", My.Computer.Name, "KarteNote" & Today.ToString("yyyyMMdd") & ".txt")
            Directory.CreateDirectory(Path.GetDirectoryName(LogFile))
            LogFileW = New StreamWriter(LogFile, True)
        End If

        IC.gr = gr
        IC.BS = BS
        IC.UI = UI
        IC.Owner = Me
        IC.AppPath = AppPath
        IC.SetSC(RecTextLicense)
        IC.InkC.Visibility = Visibility.Collapsed
        For Each L As NImageList In {IL, SIL}
            L.gr = gr
            L.BS = BS
            L.MWindow = Me
            L.ItemHeight = 120
            L.DragMode = True
        Next

        Functions.SetTantoCmb(BS, CmbTanto, TantosyaEnum.Dr)
        Functions.SetTantoCmb(BS, CmbTanto, TantosyaEnum.Dh, False)
        Dim Tanto As String = gr.regkey2.GetValue("KarteNoteTantosya", "")
        For Each t As TextBlock In CmbTanto.Items
            If t.Text = Tanto Then CmbTanto.SelectedItem = t
        Next
        Select Case gr.regkey2.GetValue("KarteNoteTextBorderColor", "BLACK")
            Case "BLUE"
                BrushColor = Colors.Blue
                CmdCBBlue.IsChecked = True
                CmdCBBlue1.IsChecked = True
            Case "RED"
                BrushColor = Colors.Red
                CmdCBRed.IsChecked = True
                CmdCBRed1.IsChecked = True
            Case "NONE"
                CmdCBNone.IsChecked = True
                CmdCBNone1.IsChecked = True
            Case Else
                BrushColor = Colors.Black
                CmdCBBlack.IsChecked = True
                CmdCBBlack1.IsChecked = True
        End Select
        IC.TextBorderColor = BrushColor
        IC.DrawPenWidth = gr.regkey2.GetValue("KarteNoteDrawPenWidth", 2)
        IC.TextFontSize = gr.regkey2.GetValue("KarteNoteTextFontSize", 16)
        IC.EraseWidth = gr.regkey2.GetValue("KarteNoteEraseWidth", 2)
        ShishikiFontSize = gr.regkey2.GetValue("KarteNoteShishikiFontSize", 14)
        CmdEdit_Click(CmdFree, Nothing)

        NewInstance = Environment.GetCommandLineArgs()
        AddHandler SingleInstanceHelper.SingleInstanceApp.RemoteObject.Received, Sub(s, e) NewInstance = e.CommandArgs
        Tim = New DispatcherTimer With {.Interval = TimeSpan.FromMilliseconds(500)}
        Tim.Start()
        TimAutoSave = New DispatcherTimer With {.Interval = TimeSpan.FromMinutes(5)}
        If BS.KarteNoteAutoSaveFlg Then TimAutoSave.Start()
    End Sub

    ''' <summary>On a touch PC (HKLM DE TOUCH_MODE 1) the canvas takes touch and pen, with wider scroll bars.</summary>
    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If gr.regkey.GetValue("TOUCH_MODE", 0) = 1 Then
            IC.TouchMode = True
            IC.StylusMode = True
            IC.SetPenMode()
            IC.TouchModeChange()
            IL.TouchModeChange()
            SIL.TouchModeChange()
        End If
    End Sub

    ''' <summary>The operation log, kept only while HKLM DE DEBUG is 1.</summary>
    Public Sub WriteLog(Msg As String)
        If Not DebugFlg Then Return
        Try
            LogFileW.WriteLine(Now.ToString("yyyy/MM/dd HH:mm:ss") & vbTab & Msg)
            LogFileW.Flush()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>False, with a message, while no patient is open.</summary>
    Private Function CheckKanjya() As Boolean
        If KI Is Nothing Then
            MessageBox.Show("患者を選択して下さい")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' True when the caller may leave the open page: nothing changed, it was saved, or the user
    ''' chose not to save. False on Cancel or a failed save.
    ''' </summary>
    Private Function CheckAndSave() As Boolean
        If NowKni Is Nothing OrElse IC.DataChange = False Then Return True
        Select Case MessageBox.Show("保存しますか", "確認", MessageBoxButton.YesNoCancel, MessageBoxImage.Question)
            Case MessageBoxResult.Yes
                Return DataSave()
            Case MessageBoxResult.No
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Reads the patient's pages into KL, the open page keeping its KNItem, and lays out their
    ''' buttons: by year and kind under BS.KarteNoteMenuFlg (collapsed), else one list.
    ''' </summary>
    Private Sub MakeList()
        KL = KNFile.Pages(Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "Clinical"))
        If NowKni IsNot Nothing Then
            Dim i As Integer = KL.FindIndex(Function(c) c.No = NowKni.No)
            If i > -1 Then KL(i) = NowKni
        End If
        SetSearchText()
        SpPage.Children.Clear()
        If BS.KarteNoteMenuFlg Then
            For Each y In KL.GroupBy(Function(c) c.Torokubi.Year)
                Dim ysp As StackPanel = AddButton2(y.Key & "年", y.Key, 2, SpPage)
                For Each k In y.GroupBy(Function(c) c.KbnName)
                    AddButton2(k.Key, y.Key, 3, ysp)
                Next
            Next
            For Each kni As KNItem In KL
                AddButton3(kni)
            Next
        Else
            For Each kni As KNItem In KL
                AddButton(kni)
            Next
        End If
        If NowKni IsNot Nothing Then ButtonCheckChange(NowKni.No)
    End Sub

    ''' <summary>
    ''' A sound icon was placed (sender: its KNImageTagItem): the microphone is recorded until
    ''' CmdRecStop, the end of dictation or Closing stops it.
    ''' </summary>
    Private Async Sub IC_SoundModeChanged(sender As Object, e As EventArgs) Handles IC.SoundModeChanged
        If IsRecording Then Await StopRecording()
        SoundTagItem = CType(sender, KNImageTagItem)
        mc = New Windows.Media.Capture.MediaCapture
        Try
            Await mc.InitializeAsync(New Windows.Media.Capture.MediaCaptureInitializationSettings With {.StreamingCaptureMode = Windows.Media.Capture.StreamingCaptureMode.Audio})
            mb = New Windows.Storage.Streams.InMemoryRandomAccessStream
            Await mc.StartRecordToStreamAsync(Windows.Media.MediaProperties.MediaEncodingProfile.CreateMp3(Windows.Media.MediaProperties.AudioEncodingQuality.Auto), mb)
            IsRecording = True
            MsgSound.Visibility = Visibility.Visible
            CmdRecStop.Visibility = Visibility.Visible
            WriteLog("録音開始")
        Catch ex As Exception
            mc.Dispose()
            MessageBox.Show("録音できません" & vbCrLf & ex.Message, "確認", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>Ends the recording and writes it beside its sound icon as the icon's SourceFile (.mp3).</summary>
    Public Async Function StopRecording() As Task
        IsRecording = False
        MsgSound.Visibility = Visibility.Collapsed
        Try
            Await mc.StopRecordAsync()
            Using s As Stream = mb.AsStreamForRead(), fs As New FileStream(Path.Combine(Path.GetDirectoryName(SoundTagItem.FileName), SoundTagItem.ii.SourceFile), FileMode.Create)
                Await s.CopyToAsync(fs)
            End Using
            WriteLog("録音終了")
        Catch ex As Exception
            WriteLog("録音終了失敗:" & ex.Message)
        Finally
            mc.Dispose()
            mb.Dispose()
        End Try
    End Function

    ''' <summary>Stops dictation and recording (shown while either runs).</summary>
    Private Async Sub CmdRecStop_Click(sender As Object, e As RoutedEventArgs) Handles CmdRecStop.Click
        Await IC.StopRecongizer()
    End Sub
End Class
