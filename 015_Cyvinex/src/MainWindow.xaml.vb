Imports System.IO
Imports System.Text
Imports System.Net.Http
Imports System.Net.Http.Formatting
Imports System.Windows
Imports System.Windows.Input

Public Class MainWindow

    Private gr As GlobalRegistry = New GlobalRegistry(False, True, False, False)
    Private BS As BaseSettingInfo = gr.BS
    Private KI As KanjyaItem
    Private UI As UIHelper = New UIHelper(gr, BS)
    Private NewInstance() As String
    Private IInfo As IINInfo

    '' <summary>
    ''Tvmホームページ参照値
    ''</summary>
    Private Const TvmUrl As String = "https://tvm.example/api/"

    Private Client As HttpClient = New HttpClient
    Private Client2 As HttpClient = New HttpClient

    Private ClinicId As String

    Public Sub New()
        InitializeComponent()

        AddHandler SingleInstanceHelper.SingleInstanceApp.RemoteObject.Received, AddressOf RemoteEventRecieved

        Dim IconUri As Uri = New Uri("pack://application:,,,/TvmRelay;component/Icon.ico", UriKind.Absolute)
        _notify = New NotifyIconEx.NotifyIconEx(IconUri, "お口を録画", CType(Me.FindResource("cMenu"), Controls.ContextMenu))

        ' The explanation master is optional. When the file is missing, WinBikoSelect receives
        ' Nothing.
        If NFil.FileExt(gr.GetBaseFolder(), "Master\TvmBiko.xml") Then
            BikoM = CType(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\TvmBiko.xml"), GetType(List(Of BikoMasterItem))), List(Of BikoMasterItem))
        Else
            BikoM = Nothing
        End If
    End Sub

    Public Class ReturnData
        Public Property CID As Integer
        Public Property DataList As List(Of DataItem)
        Public Property HasError As Integer
        Public Property LastError As String
        Public Property URL As String
        Public Property Int1 As Integer
        Public Property Int2 As Integer
        Public Property Str1 As String
        Public Property Str2 As String

    End Class

    Public Class DataItem
        Public Property KARUTE_NO As String
        Public Property SESSION_ID As String
        Public Property VIDEO_ID As String
        Public Property VIDEO_URL As String
        Public Property TOROKUBI As Date
    End Class

    Public Class RequesutData
        Public Property PID As String
        Public Property CID As Integer
        Public Property Pass As String
        Public Property KaruteNo As String
        Public Property KanjyaMei As String
        Public Property Tanjyobi As String
        Public Property SyosaiText As String
        Public Property DeleteFlg As Integer
        Public Property VideoId As String
        Public Property SeddionId As String
        Public Property Torokubi As Date
    End Class

    ''' <summary>
    ''' Posts ld as JSON to Url, resolved against Client.BaseAddress. It never returns Nothing. A
    ''' non-success status or an exception gives a fresh ReturnData, so CID is 0, HasError is 0,
    ''' Int1 is 0 and DataList is Nothing, and callers must read those defaults as "no answer".
    ''' </summary>
    Public Async Function GetItem(ByVal Url As String, ld As RequesutData) As Task(Of ReturnData)
        Dim rtn As ReturnData
        Try
            rtn = Nothing
            Dim response As HttpResponseMessage = Await Client.PostAsJsonAsync(Url, ld)
            If response.IsSuccessStatusCode Then
                Dim data As ReturnData = Await response.Content.ReadAsAsync(Of ReturnData)()
                rtn = data

            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString)
        End Try
        If rtn Is Nothing Then
            rtn = New ReturnData
        End If

        Return rtn

    End Function

    Private Async Sub SetPatient(k As KanjyaItem, Optional Picture As Boolean = True)
        Dim ld As RequesutData
        If k Is Nothing Then
            KI = Nothing
            tKanjyaMei.Text = ""
            tKarute.Text = ""
            tSyosai.Text = ""
            tTorokubi.Text = ""

            Exit Sub
        End If
        KI = k
        tKarute.Text = gr.GetPatientNo(KI.KaruteNo)


        Dim sd As New StringBuilder
        tKanjyaMei.Text = KI.KanjyaMei & " " & KI.SexName & " "
        ld = New RequesutData
        ld.PID = IInfo.PID
        ld.Pass = IInfo.TvmCode

        ' ClinicId holds the CID from TPLogin as text, so CInt cannot fail after a successful
        ' login.
        ld.CID = CInt(ClinicId)
        ld.KaruteNo = tKarute.Text

        ' A Date compared with Nothing tests for the default Date, meaning no birthday. Every
        ' request to the service carries the birthday, so without one all actions are hidden and
        ' TPCheck is not called.
        If KI.Tanjyobi <> Nothing Then
            ld.Tanjyobi = KI.Tanjyobi.ToString("yyyy/MM/dd")
            tKanjyaMei.Text = tKanjyaMei.Text & KI.Nenrei & "才(" & KI.Tanjyobi.ToString("yyyy/MM/dd") & ")"
        Else
            MessageBox.Show("患者マスタから誕生日を設定してください")
            CmdSend.Visibility = Windows.Visibility.Hidden
            tTorokubi.Text = ""
            tSyosai.Text = ""
            CmdDelete.Visibility = Windows.Visibility.Hidden
            CmdPrint.Visibility = Windows.Visibility.Hidden
            Exit Sub
        End If

        Dim Rtn As ReturnData = Await GetItem("TPCheck", ld)

        If Rtn.HasError = 0 Then
            '' register
            If Rtn.Int1 = 1 Then
                CmdDelete.Visibility = Windows.Visibility.Visible
                CmdPrint.Visibility = Windows.Visibility.Visible
                CmdSend.Visibility = Windows.Visibility.Hidden
                tTorokubi.Text = "登録日：" & Rtn.Str2
                tSyosai.Text = Rtn.Str1
            Else
                CmdDelete.Visibility = Windows.Visibility.Hidden
                CmdPrint.Visibility = Windows.Visibility.Hidden
                tTorokubi.Text = ""
                tSyosai.Text = ""
                CmdSend.Visibility = Windows.Visibility.Visible
            End If
        Else
            CmdDelete.Visibility = Windows.Visibility.Hidden
            CmdPrint.Visibility = Windows.Visibility.Hidden
            tTorokubi.Text = ""
            tSyosai.Text = ""
            CmdSend.Visibility = Windows.Visibility.Visible
        End If

    End Sub

    Private _notify As NotifyIconEx.NotifyIconEx

    Private Async Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' The registry value TvmUrl overrides the constant. Call names such as "TPLogin" are
        ' relative, so the base must end in "/"; otherwise Uri resolution replaces its last path
        ' segment.
        Client.BaseAddress = New Uri(CStr(gr.regkey.GetValue("TvmUrl", TvmUrl)))
        Client.DefaultRequestHeaders.Accept.Clear()
        Client.DefaultRequestHeaders.Accept.Add(New Headers.MediaTypeWithQualityHeaderValue("application/json"))

        IInfo = gr.GetIinInfo

        If String.IsNullOrEmpty(IInfo.TvmCode) Then
            MessageBox.Show("Tvmコード未登録", "確認", MessageBoxButton.OK, MessageBoxImage.Error)
            System.Environment.Exit(0)
        End If

        If IInfo.LightFlg Then
            MessageBox.Show("ライトエラー", "確認", MessageBoxButton.OK, MessageBoxImage.Error)
            System.Environment.Exit(0)

        End If


        Dim ld As RequesutData = New RequesutData
        ld.PID = IInfo.PID
        ld.Pass = IInfo.TvmCode

        Dim Rtn As ReturnData = Await GetItem("TPLogin", ld)

        ' CID 0 is also what GetItem returns when the call failed, so an unreachable server ends
        ' the program here too.
        If Rtn.CID = 0 Then

            MessageBox.Show("クリニックID取得失敗", "確認", MessageBoxButton.OK, MessageBoxImage.Error)
            System.Environment.Exit(0)
        End If

        ClinicId = Rtn.CID

        ' Tim only hands over arguments from a second launch, so 2 seconds is just the delay
        ' before they take effect.
        Tim.Interval = New TimeSpan(0, 0, 2)
        Tim.IsEnabled = True

        ' Only the recording PC polls for finished videos, every 5 minutes.
        If gr.regkey.GetValue("TVM_PC", 0) = 1 Then
            Tim2.Interval = New TimeSpan(0, 5, 0)
            Tim2.Start()
        End If

        SetSwitch(System.Environment.GetCommandLineArgs)

    End Sub

    Public Sub RemoteEventRecieved(ByVal sender As Object, ByVal e As singleinstancehelper.RemoteObject.RemoteEventArgs)

        ' Only the latest argument set is kept. A second launch before the next Tim tick replaces
        ' the first one's arguments.
        NewInstance = e.CommandArgs

    End Sub

    Private Sub CmdKarute_Click(sender As Object, e As RoutedEventArgs) Handles CmdKarute.Click
        Dim PatientUI As UIHelper = New UIHelper(gr, BS)
        PatientUI.Owner = Me
        If PatientUI.PatientSearch Then

            SetPatient(PatientUI.KI)
        End If

    End Sub

    Public Sub SetSwitch(CmdArgs() As String)
        Dim i As Integer
        Dim kc As KanjyaItem
        Dim sw As String

        ' Index 0 is the program path, so switches start at 1. Only the character after "/" is
        ' read, so "/close" acts as "/c".
        If CmdArgs.Length <= 1 Then
            Exit Sub
        End If
        For i = 1 To CmdArgs.Length - 1
            If Mid(CmdArgs(i), 1, 1) = "/" Then

                sw = StrConv(Mid(CmdArgs(i), 2, 1), VbStrConv.Lowercase)
                Select Case sw
                    Case "c"

                        ' "/c" needs the next argument as a karte number. When it is the last
                        ' argument the switch is ignored.
                        If i < CmdArgs.Length - 1 Then
                            kc = gr.GetKanjya(gr.GetPatientNo(CLng(CmdArgs(i + 1))), False)
                            If kc IsNot Nothing Then
                                SetPatient(kc)
                            End If
                            Me.WindowState = WindowState.Normal
                        End If
                    Case "e"
                        ' EndFlg lets Closing really close instead of minimizing to the tray.
                        EndFlg = True
                        Me.Close()
                    Case "m"
                        Me.WindowState = WindowState.Minimized
                        Me.ShowInTaskbar = False
                End Select
            End If
        Next

    End Sub

    Private Sub Tim_Tick(sender As Object, e As EventArgs) Handles Tim.Tick
        ' SetSwitch can open message boxes, which keep the dispatcher running; disabling stops a
        ' new tick from re-entering meanwhile.
        Tim.IsEnabled = False
        If NewInstance IsNot Nothing Then
            If NewInstance.Length > 0 Then
                singleinstancehelper.SingleInstanceApp.Helper.WindowActivate(Me)
                SetSwitch(NewInstance)
                NewInstance = Nothing
            End If
        End If
        Tim.IsEnabled = True
    End Sub

    Private Sub CmdKanjya_Click(sender As Object, e As RoutedEventArgs) Handles CmdKanjya.Click
        Dim k As String
        Dim w As WinKanjya = New WinKanjya

        If KI IsNot Nothing Then
            k = KI.KaruteNo
            w.KI = gr.GetKanjya(KI.KaruteNo, True)
        End If
        w.WindowStartupLocation = WindowStartupLocation.CenterOwner
        w.Owner = Me
        w.WindowMode = True
        If w.ShowDialog = True Then
            If w.KI Is Nothing Then
                SetPatient(Nothing, False)
                Exit Sub
            Else
                If String.IsNullOrEmpty(w.KI.KaruteNo) Then
                    SetPatient(Nothing, False)
                Else
                    KI = w.KI
                    SetPatient(KI)
                End If

            End If
        End If
    End Sub

    Private Sub tKarute_KeyDown(sender As Object, e As KeyEventArgs) Handles tKarute.KeyDown
        Dim kik As KanjyaItem

        If e.Key = Key.Enter Then
            ' An empty or non-numeric entry clears the whole form.
            If tKarute.Text <> "" AndAlso IsNumeric(tKarute.Text) Then

                kik = gr.GetKanjya(tKarute.Text, False)
                If gr.LastError <> "" Then


                    If gr.regkey.GetValue("DEBUG", 0) = 1 Then
                        MessageBox.Show(gr.LastError)
                    End If

                End If
                ' An empty name means no patient was found. The box is restored to the current
                ' patient's number.
                If kik.KanjyaMei = "" Then
                    If KI IsNot Nothing Then
                        tKarute.Text = gr.GetPatientNo(KI.KaruteNo)
                    Else
                        tKarute.Text = ""
                    End If
                    Exit Sub
                End If
                KI = kik
                tKarute.Text = gr.GetPatientNo(KI.KaruteNo)
                SetPatient(KI)
            Else
                SetPatient(Nothing)
                tKarute.Focus()

            End If

        End If


    End Sub

    Dim EndFlg As Boolean = False

    Private WithEvents Tim As System.Windows.Threading.DispatcherTimer = New System.Windows.Threading.DispatcherTimer
    Private WithEvents Tim2 As System.Windows.Threading.DispatcherTimer = New System.Windows.Threading.DispatcherTimer

    Private Sub MainWindow_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing

        ' On the recording PC, closing only minimizes so Tim2 keeps downloading. The menu Exit and
        ' "/e" set EndFlg to get past this. Disposing _notify removes the tray icon.
        If gr.regkey.GetValue("TVM_PC", 0) = 1 AndAlso EndFlg = False Then
            e.Cancel = True
            Me.WindowState = WindowState.Minimized
        Else

            _notify.Dispose()
        End If

    End Sub
    ''' <summary>
    ''' Appends one tab-separated line to LOG\yyyyMMdd\TVMyyyyMMdd.txt. All errors are swallowed, so
    ''' logging never stops the download loop.
    ''' </summary>
    Public Sub SetLog(Karute As String, KanjyaName As String)
        Try

            Dim LogFolderName As String
            LogFolderName = Path.Combine(gr.BaseFolder, "LOG\" & Today.ToString("yyyyMMdd"))
            If Not Directory.Exists(LogFolderName) Then
                Directory.CreateDirectory(LogFolderName)
            End If


            Dim FileName As String = Path.Combine(LogFolderName, "TVM" & Today.ToString("yyyyMMdd") & ".txt")
            Using sw As StreamWriter = New StreamWriter(FileName, True)
                sw.WriteLine(Now.ToString("yyyy/MM/dd HH:mm:ss") & vbTab & "TVM" & vbTab & Karute & vbTab & KanjyaName & vbTab & "保存")
                sw.Flush()
                sw.Close()
            End Using

        Catch ex As Exception

        End Try
    End Sub

    Private Sub MenuItem_Show_Click(sender As Object, e As RoutedEventArgs)
        Me.WindowState = WindowState.Normal
    End Sub

    Private Sub MenuItem_Exit_Click(sender As Object, e As RoutedEventArgs)
        EndFlg = True
        Me.Close()
    End Sub

    Private Sub MainWindow_StateChanged(sender As Object, e As EventArgs) Handles Me.StateChanged

        Select Case WindowState
            Case WindowState.Normal
                Me.ShowInTaskbar = True
            Case WindowState.Maximized
                Me.ShowInTaskbar = True
            Case WindowState.Minimized
                Me.ShowInTaskbar = False
        End Select
    End Sub

    Dim BikoM As List(Of BikoMasterItem)

    Private Sub CmdBiko_Click(sender As Object, e As RoutedEventArgs) Handles CmdBiko.Click
        Dim w As WinBikoSelect = New WinBikoSelect
        w.BM = BikoM
        w.Title = "説明文"
        w.BikoString = tSyosai.Text
        w.Owner = Me
        If w.ShowDialog = True Then
            tSyosai.Text = w.BikoString
        End If


    End Sub

    Private Sub CmdPrint_Click(sender As Object, e As RoutedEventArgs) Handles CmdPrint.Click
        Dim Wp As WinPrint

        If KI Is Nothing Then
            MessageBox.Show("患者を選択してください")
            Exit Sub
        End If

        If KI.Tanjyobi = Nothing Then
            MessageBox.Show("患者誕生日を入力してください")
            Exit Sub
        End If

        Wp = New WinPrint
        Wp.Owner = Me
        Wp.KaruteNo = CInt(KI.KaruteNo)
        Wp.ClinicId = ClinicId
        Wp.MWindow = Me
        Wp.gr = gr
        Wp.BS = BS
        Wp.UI = UI
        Wp.Preview()
        Wp.ShowDialog()

    End Sub

    Async Private Sub CmdSend_Click(sender As Object, e As RoutedEventArgs) Handles CmdSend.Click

        If String.IsNullOrEmpty(tKarute.Text) Then
            MessageBox.Show("患者を選択してください")
            Exit Sub
        End If
        ' This check keeps the CInt below from throwing.
        If IsNumeric(tKarute.Text) = False Then
            MessageBox.Show("数値化出来ないカルテ番号は選択できません")
            Exit Sub
        End If

        If String.IsNullOrEmpty(tKarute.Text) Then
            MessageBox.Show("患者を選択してください")
            Exit Sub
        End If
        If String.IsNullOrEmpty(tSyosai.Text) Then
            MessageBox.Show("患者への説明文書を入力して下さい")
            Exit Sub
        End If

        If KI Is Nothing Then
            MessageBox.Show("患者を選択してください")
            Exit Sub
        End If

        If KI.Tanjyobi = Nothing Then
            MessageBox.Show("患者誕生日を入力してください")
            Exit Sub
        End If


        Dim ld As RequesutData = New RequesutData
        ld.PID = IInfo.PID
        ld.Pass = IInfo.TvmCode
        ld.CID = CInt(ClinicId)
        ' KaruteNo is a String, so the number is converted back to text and leading zeros are
        ' dropped, e.g. "00123" is sent as "123".
        ld.KaruteNo = CInt(tKarute.Text)
        ld.KanjyaMei = KI.KanjyaMei
        ld.Tanjyobi = KI.Tanjyobi.ToString("yyyy/MM/dd")
        ld.SyosaiText = tSyosai.Text
        Dim Rtn As ReturnData = Await GetItem("TPSend", ld)

        If Rtn.HasError = 1 Then
            MessageBox.Show(Rtn.LastError, "登録失敗")
        Else
            CmdDelete.Visibility = Windows.Visibility.Visible
            CmdPrint.Visibility = Windows.Visibility.Visible

            ' The date shown is this PC's date, not one returned by the service.
            tTorokubi.Text = "登録日：" & Today.ToString("yyyy/MM/dd")
            CmdSend.Visibility = Windows.Visibility.Hidden
            MessageBox.Show("登録しました", "成功")
        End If

    End Sub

    Async Private Sub CmdDelete_Click(sender As Object, e As RoutedEventArgs) Handles CmdDelete.Click

        If String.IsNullOrEmpty(tKarute.Text) Then
            MessageBox.Show("患者を選択してください")
            Exit Sub
        End If
        If IsNumeric(tKarute.Text) = False Then
            MessageBox.Show("数値化出来ないカルテ番号は選択できません")
            Exit Sub
        End If

        If KI Is Nothing Then
            MessageBox.Show("患者を選択してください")
            Exit Sub
        End If

        If KI.Tanjyobi = Nothing Then
            MessageBox.Show("患者誕生日を入力してください")
            Exit Sub
        End If

        Dim ld As RequesutData = New RequesutData
        ld.PID = IInfo.PID
        ld.Pass = IInfo.TvmCode
        ld.CID = CInt(ClinicId)
        ld.KaruteNo = CInt(tKarute.Text)
        ld.Tanjyobi = KI.Tanjyobi.ToString("yyyy/MM/dd")
        ld.DeleteFlg = 1
        Dim Rtn As ReturnData = Await GetItem("TPSend", ld)

        If Rtn.HasError = 1 Then
            MessageBox.Show(Rtn.LastError, "登録失敗")
        End If
        CmdDelete.Visibility = Windows.Visibility.Hidden
        CmdPrint.Visibility = Windows.Visibility.Hidden
        tTorokubi.Text = ""
        tSyosai.Text = ""
        CmdSend.Visibility = Windows.Visibility.Visible

    End Sub

    Private Async Sub Tim2_Tick(sender As Object, e As EventArgs) Handles Tim2.Tick
        Dim Rtn As ReturnData
        Dim rq As RequesutData

        ' Tim2 stays off until the whole run finishes, so a slow download can never overlap the
        ' next 5-minute tick.
        Tim2.IsEnabled = False
        rq = New RequesutData
        rq.PID = IInfo.PID
        rq.Pass = IInfo.TvmCode
        rq.CID = CInt(ClinicId)

        Rtn = Await GetItem("TPGetList", rq)
        If Rtn.DataList IsNot Nothing Then
            For Each d In Rtn.DataList
                ' rq is reused for every item. These three fields are overwritten each pass before
                ' TPComplete sends them.
                rq.SeddionId = d.SESSION_ID
                rq.VideoId = d.VIDEO_ID
                rq.Torokubi = d.TOROKUBI

                Dim ii As New ImageInfomation
                Dim k As KanjyaItem = gr.GetKanjya(d.KARUTE_NO, False)

                ' A video whose karte number has no local patient is skipped, and TPComplete is
                ' not sent for it.
                If k Is Nothing Then
                    Continue For
                End If

                ii.KNo = gr.GetPatientNo(d.KARUTE_NO)

                ii.ImageDate = d.TOROKUBI
                ii.ID = d.VIDEO_ID
                ii.ExeID = ExeIDEnum.TVM
                ii.ImageType = ImageTypeEnum.TVM

                Try

                    Dim Dfull As String
                    Dfull = gr.GetPatientFolder(ii.KNo)
                    ' The file stem is "TVM" plus the registration time to the second (14 digits).
                    ' The mp4, jpg and xml share it, and a second video with the same time
                    ' overwrites the first.
                    Dim stm As String = "TVM" & ii.ImageDate.ToString("yyyyMMddHHmmss")
                    Dim PicName As String = System.IO.Path.Combine(Dfull, "Video", stm & ".jpg")

                    Dim Mov As String = System.IO.Path.Combine(Dfull, "Video", stm & ".mp4")
                    Dim XmlName As String = System.IO.Path.Combine(Dfull, "Video", stm & ".xml")
                    ' Only the file name is stored, so the record stays valid if the patient
                    ' folder moves.
                    ii.SourceFile = stm & ".mp4"
                    If Directory.Exists(System.IO.Path.Combine(Dfull, "Video")) = False Then
                        Try
                            Directory.CreateDirectory(System.IO.Path.Combine(Dfull, "Video"))
                        Catch ex As Exception

                        End Try


                    End If

                    Dim httpRequest As HttpRequestMessage = New HttpRequestMessage(HttpMethod.Get, New Uri(d.VIDEO_URL))
                    Dim httpResponse As HttpResponseMessage
                    Dim httpContent As HttpContent

                    Using httpRequest
                        ' ResponseHeadersRead streams the body to disk instead of buffering the
                        ' whole video in memory.
                        httpResponse = Await Client2.SendAsync(httpRequest, HttpCompletionOption.ResponseHeadersRead)

                        Using httpResponse
                            ' With any status other than OK, no video file is written for this
                            ' item.
                            If httpResponse.StatusCode = System.Net.HttpStatusCode.OK Then
                                httpContent = httpResponse.Content
                                Using httpContent
                                    Using contentStream As Stream = Await httpContent.ReadAsStreamAsync()
                                        Using ms As FileStream = New FileStream(Mov, FileMode.Create, FileAccess.Write, FileShare.None)
                                            contentStream.CopyTo(ms)
                                        End Using
                                    End Using
                                End Using
                            End If
                        End Using
                    End Using


                    Dim img As System.Drawing.Bitmap
                    ' The Windows shell extracts the frame from the saved mp4, so the download
                    ' must be complete and its stream closed before this line.
                    img = Microsoft.WindowsAPICodePack.Shell.ShellFile.FromFilePath(Mov).Thumbnail.ExtraLargeBitmap
                    img.Save(PicName, System.Drawing.Imaging.ImageFormat.Jpeg)

                    Dim Thumbnail As System.Drawing.Bitmap
                    Using fs As New FileStream(PicName, FileMode.Open, FileAccess.Read)
                        Thumbnail = CType(System.Drawing.Image.FromStream(fs), System.Drawing.Bitmap)

                        fs.Close()
                    End Using
                    ' A portrait frame is recorded as needing a 90 degree turn.
                    If Thumbnail.Height > Thumbnail.Width Then
                        ii.RotateAngle = 90
                    End If

                    Dim g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(Thumbnail)
                    ' The pen width is 10% of the height and each line is centred at 5% and 95%.
                    ' The black bands therefore cover 0–10% and 90–100%, like film edges. For a
                    ' 200×100 image: pen 10, bands at y 0–10 and 90–100.
                    Dim p As System.Drawing.Pen = New System.Drawing.Pen(System.Drawing.Brushes.Black, CSng(img.Height / 10))

                    g.DrawLine(p, 0, CSng(img.Height * 0.05), img.Width, CSng(img.Height * 0.05))
                    g.DrawLine(p, 0, CSng(img.Height * 0.95), img.Width, CSng(img.Height * 0.95))


                    Dim r As System.Drawing.Rectangle = New System.Drawing.Rectangle
                    ' This step punches ten white sprocket holes into each band. Each hole is 5%
                    ' wide and 6% high, set at x = i×10% of the width, y 2% and 92%. For 200×100:
                    ' 10×6 holes at x 0, 20, …, 180 and y 2 and 92.
                    For i As Integer = 0 To 9

                        r.Width = img.Width * 0.05
                        r.Height = img.Height * 0.06

                        r.X = img.Width * i / 10
                        r.Y = img.Height * 0.02
                        g.FillRectangle(System.Drawing.Brushes.White, r)
                        r.Y = img.Height * 0.92
                        g.FillRectangle(System.Drawing.Brushes.White, r)

                    Next
                    ' This overwrites the plain shell thumbnail with the film-strip version.
                    Thumbnail.Save(PicName, System.Drawing.Imaging.ImageFormat.Jpeg)

                    GlobalRegistry.NXmlClass.SaveXmlClass(XmlName, ii, GetType(ImageInfomation), False, Nothing)

                    SetLog(k.KaruteNo, k.KanjyaMei)

                    ' TPComplete is sent only after every step above succeeded. Any exception in
                    ' this Try skips it and the notice, and moves on to the next item.
                    Dim rtn2 As ReturnData = Await GetItem("TPComplete", rq)

                    _notify.ShowBalloonTip(1000, "お口を録画ビデオファイル受信", k.KaruteNo & " " & k.KanjyaMei, NotifyIconEx.ToolTipIconEx.Info)
                Catch ex As Exception
                End Try
            Next
        End If

        Tim2.IsEnabled = True
    End Sub


End Class
