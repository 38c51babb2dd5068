Imports System.Text
Imports System.Windows
Imports System.Windows.Controls
Imports Leadtools
Imports Leadtools.Codecs

''' <summary>
''' Main launcher window. It holds the selected patient, starts companion programs for that patient,
''' and passes notices from background checks through a locked stack that a two-second dispatcher
''' timer drains one dialog at a time.
''' </summary>
Public Class DeLight
    Dim gr As New GlobalRegistry(False, True, False)
    Dim BS As BaseSettingInfo = gr.BS
    Dim UI As New UIHelper(gr, BS)
    ''' <summary>
    ''' Arguments handed over by a second launch. RemoteEventRecieved sets them, and Tim_Tick
    ''' consumes them and resets this to Nothing.
    ''' </summary>
    Private NewInstance() As String
    Dim IInfo As IINInfo
    ''' <summary>
    ''' Shared between the background check threads (through PushMessage) and Tim_Tick, and both
    ''' lock the stack itself. Because it is a stack, the most recently pushed notice is shown
    ''' first.
    ''' </summary>
    Public MessageTask As New Stack(Of MessageClass)
    Dim AppPath As String
    ''' <summary>
    ''' Polls every two seconds once DeLight_Loaded enables it; see Tim_Tick.
    ''' </summary>
    Public WithEvents Tim As New System.Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' Currently selected patient, or Nothing when none is selected. Buttons that need a patient
    ''' check it through CheckKanjya.
    ''' </summary>
    Public KI As KanjyaItem

    Public Sub New()

        ' この呼び出しは、デザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        IInfo = gr.GetIinInfo
        ' Directory of the running executable. Companion programs and the pending update helper
        ' are resolved against it.
        AppPath = IO.Path.GetDirectoryName(Process.GetCurrentProcess.MainModule.FileName)
        ' Without base settings nothing else can run, so the process ends before any license or
        ' folder check.
        If BS Is Nothing Then
            MessageBox.Show("初期設定を読めませんでした。" & vbCrLf & "初期設定が終わっていないかデータフォルダにアクセスできません")
            Environment.Exit(0)
        End If
        ' Runs before gr.CheckLicense so that any expiry date it renews or caps is already stored.
        CheckServerLicense()
        If gr.CheckLicense(Nothing) = False Then
            MessageBox.Show("ライセンス確認の為、カルテサーバにて達人プラスを起動して下さい。")
            Environment.Exit(0)
        End If

        Try
            Try
                ' A pending NewUpdateRun.exe is copied over to UpdateRun.exe, and the pending file
                ' is deleted only after the copy reports success.
                If NFil.FileExt(AppPath, "NewUpdateRun.exe") Then
                    If NFil.FileCopy(NFil.GetFullPath(AppPath, "NewUpdateRun.exe"), NFil.GetFullPath(AppPath, "UpdateRun.exe"), False) Then
                        NFil.FileDelete(NFil.GetFullPath(AppPath, "NewUpdateRun.exe"))
                    Else
                        ' When the copy fails, the notice is queued with AppEndFlg set, so
                        ' Tim_Tick closes the window after the user dismisses it. It is pushed
                        ' without the lock because the background threads only start in
                        ' DeLight_Loaded.
                        Dim MC As New MessageClass
                        MC.URLFlg = False
                        MC.DontShowID = 0
                        MC.Message = "前回のアップデート作業を完了させる為、達人プラスのアイコンを右クリックし、「管理者として実行」を左クリックしてください。" & vbCrLf & vbCrLf & "このメッセージを閉じると達人プラスを終了します。"
                        MC.Upgrade = False
                        MC.Title = "アップデート"
                        MC.URL = ""
                        MC.DontShowBox = False
                        MC.AutoBackUpErrorFlg = False
                        MC.AppEndFlg = True
                        MessageTask.Push(MC)
                    End If
                End If
            Catch ex As Exception
            End Try

            ' Index 0 is the executable path, so a switch is only looked for from index 1. "/D"
            ' delays startup by 30000 ms (thirty seconds) before the data folder is probed.
            Dim args As String() = Environment.GetCommandLineArgs()
            If args.Length > 1 Then
                If args(1) = "/D" Then
                    System.Threading.Thread.Sleep(30000)
                End If
            End If

            If NFol.FolderExt(gr.BaseFolder) = False Then
                MessageBox.Show("データフォルダにアクセス出来ませんでした。" & vbCrLf & "データフォルダ：" & gr.BaseFolder, "", MessageBoxButton.OK, MessageBoxImage.Hand)
                Environment.Exit(0)
            End If

            Dim Menu As String = Functions.GetCommonRegData("EXTENSIONS", "")

            ' The version shown falls back to "6.00" when the registry value is missing. Any
            ' exception in this block is swallowed, so the window still opens.
            Me.Title = IInfo.Name & "   --   " & "達人プラス Version6 Light(Version " & gr.regkey.GetValue("Version", "6.00") & ")"
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Fills the three header text boxes from a patient, or blanks them all and clears KI when
    ''' given Nothing.
    ''' </summary>
    Private Sub SetPatient(ByVal k As KanjyaItem)
        If k Is Nothing Then
            KI = Nothing
            tKanjyaMei.Text = ""
            tKarute.Text = ""
            tTanto.Text = ""
            Exit Sub
        End If
        KI = k
        tKarute.Text = gr.GetPatientNo(KI.KaruteNo)
        Dim sb As New StringBuilder
        tKanjyaMei.Text = KI.KanjyaMei & " " & KI.SexName & " "
        ' Date.MinValue marks an unknown birthday, in which case the age and birth date are left
        ' off.
        If KI.Tanjyobi <> Date.MinValue Then
            tKanjyaMei.Text = tKanjyaMei.Text & KI.Nenrei & "才(" & KI.Tanjyobi.ToString("yyyy/MM/dd") & ")"
        End If
        ' Four cases: both staff names give "Dr / DH", one name gives just that label, and no
        ' names leave the box empty.
        If KI.TantoIshi <> "" And KI.TantoEiseishi <> "" Then
            tTanto.Text = "担当Dr:" & KI.TantoIshi & " / 担当DH:" & KI.TantoEiseishi
        ElseIf KI.TantoIshi <> "" Then
            tTanto.Text = "担当Dr:" & KI.TantoIshi
        ElseIf KI.TantoEiseishi <> "" Then
            tTanto.Text = "担当DH:" & KI.TantoEiseishi
        Else
            tTanto.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Adjusts the stored expiry date (YukoKigen) depending on which server machine this is, then
    ''' caps any date that lies too far ahead.
    ''' </summary>
    Private Sub CheckServerLicense()
        Dim PCName As String = StrConv(My.Computer.Name, vbLowerCase)
        ' On the matching server, an unset expiry or one within 14 days of today is pushed to one
        ' month from today. For example, expiry today+10 gives today-4, which is before today, so
        ' it renews; expiry today+20 gives today+6 and stays.
        If PCName = "profitserver" And NFil.FileExt("C:\Profit-i\exe\PrfBoot120.exe") Then
            If IInfo.YukoKigen = Date.MinValue Then
                IInfo.YukoKigen = DateAdd(DateInterval.Month, 1, Today)
                gr.SetIinInfo(IInfo)
            ElseIf DateAdd(DateInterval.Day, -14, IInfo.YukoKigen) < Today Then
                IInfo.YukoKigen = DateAdd(DateInterval.Month, 1, Today)
                gr.SetIinInfo(IInfo)
            End If
        ElseIf PCName = "server" Then
            Using reg As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Oms\MODEL")
                ' Same renewal rule on the other server name, but only when that registry value
                ' reads "4". A missing key leaves the date untouched.
                If reg IsNot Nothing AndAlso reg.GetValue("fineVer", "") = "4" Then
                    If IInfo.YukoKigen = Date.MinValue Then
                        IInfo.YukoKigen = DateAdd(DateInterval.Month, 1, Today)
                        gr.SetIinInfo(IInfo)
                    ElseIf DateAdd(DateInterval.Day, -14, IInfo.YukoKigen) < Today Then
                        IInfo.YukoKigen = DateAdd(DateInterval.Month, 1, Today)
                        gr.SetIinInfo(IInfo)
                    End If
                End If
                If reg IsNot Nothing Then
                    reg.Close()
                End If
            End Using
        End If
        ' Any expiry more than 40 days ahead is cut back to yesterday, so today+45 becomes
        ' today-1. A renewal above yields at most today plus one month (31 days or less), so it
        ' never trips this cap.
        If IInfo.YukoKigen <> Date.MinValue AndAlso DateAdd(DateInterval.Day, 40, Today) < IInfo.YukoKigen Then
            IInfo.YukoKigen = DateAdd(DateInterval.Day, -1, Today)
            gr.SetIinInfo(IInfo)
        End If
    End Sub

    ''' <summary>
    ''' On Enter, a numeric entry is looked up. An unknown number (empty KanjyaMei) or non-numeric
    ''' text restores the current patient's formatted number, or blanks the box when none is
    ''' selected, so the box never shows a number that differs from KI.
    ''' </summary>
    Private Sub tKarute_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles tKarute.KeyDown
        If e.Key = System.Windows.Input.Key.Return Then
            If tKarute.Text <> "" AndAlso IsNumeric(tKarute.Text) Then
                Dim k As KanjyaItem = gr.GetKanjya(tKarute.Text, False)
                If k.KanjyaMei = "" Then
                    If KI IsNot Nothing Then
                        tKarute.Text = gr.GetPatientNo(KI.KaruteNo)
                    Else
                        tKarute.Text = ""
                    End If
                Else
                    KI = k
                    tKarute.Text = gr.GetPatientNo(KI.KaruteNo)
                    SetPatient(KI)
                End If
            Else
                If KI IsNot Nothing Then
                    tKarute.Text = gr.GetPatientNo(KI.KaruteNo)
                Else
                    tKarute.Text = ""
                End If
            End If
        End If
    End Sub

    Private Sub CmdClear_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdClear.Click
        SetPatient(Nothing)
        tKarute.Focus()
    End Sub

    ''' <summary>
    ''' Order matters: the remote handler is attached and this launch's own arguments are applied
    ''' first, then background checks start, and the timer starts last so it drains whatever they
    ''' push.
    ''' </summary>
    Private Sub DeLight_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        AddHandler SingleInstanceHelper.SingleInstanceApp.RemoteObject.Received, AddressOf RemoteEventRecieved

        SetSwitch(Environment.GetCommandLineArgs())

        ' Trial installs skip the update, web message, cloud and backup checks, and the web-based
        ' ones also need INTERNET=1 in the registry. The expiry, storage and log-date checks
        ' always run.
        If IInfo.Trial = False Then
            If gr.regkey.GetValue("INTERNET", 0) = 1 Then
                Dim t As New System.Threading.Thread(AddressOf CheckWebUpdate)
                t.Start()
                Dim t2 As New System.Threading.Thread(AddressOf GetWebMessage)
                t2.Start()
                Dim t9 As New System.Threading.Thread(AddressOf CheckCloudBackupMessage)
                t9.Start()
            End If
            Dim t3 As New System.Threading.Thread(AddressOf CheckUpdate)
            t3.Start()
            Dim t6 As New System.Threading.Thread(AddressOf CheckAutoBackUpError)
            t6.Start()
            Dim t7 As New System.Threading.Thread(AddressOf CheckBackUpError)
            t7.Start()
        End If

        Dim t1 As New System.Threading.Thread(AddressOf CheckYukokigen)
        t1.Start()
        Dim t4 As New System.Threading.Thread(AddressOf CheckYoryo)
        t4.Start()
        Dim t5 As New System.Threading.Thread(AddressOf CheckLogDate)
        t5.Start()

        ' Share creation is opt-in through CHECK_SHARE_FOLDER=1.
        If gr.regkey.GetValue("CHECK_SHARE_FOLDER", 0) = 1 Then
            Dim t8 As New System.Threading.Thread(AddressOf CheckShareFolder)
            t8.Start()
        End If

        Tim.Interval = New TimeSpan(0, 0, 2)
        Tim.IsEnabled = True

    End Sub

    ''' <summary>
    ''' Only stores the arguments. Tim_Tick applies them on the dispatcher thread that owns the
    ''' window and text boxes.
    ''' </summary>
    Public Sub RemoteEventRecieved(ByVal sender As Object, ByVal e As SingleInstanceHelper.RemoteObject.RemoteEventArgs)
        NewInstance = e.CommandArgs
    End Sub
    ''' <summary>
    ''' The timer is stopped for the whole tick because ShowDialog pumps messages, and further ticks
    ''' would otherwise open nested dialogs. At most one queued notice is shown per tick, so three
    ''' pushed notices take at least three ticks.
    ''' </summary>
    Private Sub Tim_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Tim.Tick
        Tim.IsEnabled = False
        If Not NewInstance Is Nothing Then
            If NewInstance.Length > 0 Then
                ' An empty argument array is ignored; otherwise the window is brought forward
                ' before the patient switch is applied.
                SingleInstanceHelper.SingleInstanceApp.Helper.WindowActivate(Me)
                SetSwitch(NewInstance)
                NewInstance = Nothing
            End If
        End If

        Dim M As MessageClass = Nothing
        SyncLock MessageTask
            If MessageTask.Count > 0 Then M = MessageTask.Pop
        End SyncLock
        If M IsNot Nothing Then
            Dim w As New WinMessage
            w.tMessage.Text = M.Message
            w.ID = M.DontShowID
            w.Owner = Me
            w.gr = gr
            w.Title = M.Title
            If M.DontShowBox = True Then
                w.GridHyoji.Visibility = System.Windows.Visibility.Visible
            Else
                w.GridHyoji.Visibility = System.Windows.Visibility.Hidden
            End If

            ' Upgrade and expiry-extension notices are questions and get Yes/No buttons; all other
            ' notices only get Close.
            If M.Upgrade = True Or M.YukokigenEncyoFlg = True Then
                w.CmdYes.Visibility = System.Windows.Visibility.Visible
                w.CmdNo.Visibility = System.Windows.Visibility.Visible
                w.CmdClose.Visibility = System.Windows.Visibility.Hidden
            Else
                w.CmdYes.Visibility = System.Windows.Visibility.Hidden
                w.CmdNo.Visibility = System.Windows.Visibility.Hidden
                w.CmdClose.Visibility = System.Windows.Visibility.Visible
            End If

            ' URL notices show the page in the embedded browser instead of the text block.
            If M.URLFlg = True Then
                w.WB.Visibility = System.Windows.Visibility.Visible
                w.tMessage.Visibility = System.Windows.Visibility.Hidden
                w.URL = M.URL
                w.Navigate()
            End If
            ' Only a Yes (dialog result True) acts. An upgrade launches UpdateRun.exe from the
            ' application folder and closes this window; an extension opens WinEncyo with the
            ' shared registry, settings and licence info.
            If w.ShowDialog = True Then
                If M.Upgrade = True Then
                    Process.Start(NFil.GetFullPath(gr.GetApplicationFolder(), "UpdateRun.exe"))
                    Me.Close()
                ElseIf M.YukokigenEncyoFlg = True Then
                    Dim wEncyo As New WinEncyo
                    wEncyo.gr = gr
                    wEncyo.BS = BS
                    wEncyo.IInfo = IInfo
                    wEncyo.Owner = Me
                    wEncyo.ShowDialog()
                End If
            End If
            ' AppEndFlg closes the window whatever the user answered.
            If M.AppEndFlg = True Then
                Me.Close()
            End If
            ' When the user ticks the don't-show box, web notices with an ID record M{ID}=1, which
            ' GetWebMessage checks before queuing that ID again. Backup error notices instead
            ' delete the per-PC log file, so CheckAutoBackUpError or CheckCloudBackupMessage find
            ' nothing next time.
            If w.DontShowReturnFlg = True Then
                If M.DontShowID > 0 Then
                    Functions.SetRegData("M" & M.DontShowID, 1, Microsoft.Win32.RegistryValueKind.DWord)
                ElseIf M.AutoBackUpErrorFlg = True Then
                    Dim PCName As String

                    PCName = My.Computer.Name

                    Dim FilePath As String = NFil.GetFullPath(gr.GetBaseFolder(), "LOG\" & PCName & "\AutoBackup.txt")
                    NFil.FileDelete(FilePath)
                ElseIf M.CloudBackUpErrorFlg = True Then
                    Dim PCName As String

                    PCName = My.Computer.Name

                    Dim FilePath As String = NFil.GetFullPath(gr.GetBaseFolder(), "LOG\" & PCName & "\Cloud.txt")
                    NFil.FileDelete(FilePath)
                End If
            End If

        End If
        Tim.IsEnabled = True
    End Sub

    ''' <summary>
    ''' Scans arguments from index 1 for "/c" or "-c" followed by a patient number, and selects that
    ''' patient. Matching is case-insensitive and compares only the character after the prefix, so
    ''' "/cx" matches too.
    ''' </summary>
    Public Sub SetSwitch(ByVal CmdArgs As String())
        Dim Dr As String = ""

        If CmdArgs.Length > 1 Then
            For i As Integer = 1 To CmdArgs.Length - 1
                If Mid(CmdArgs(i), 1, 1) = "/" Then
                    Select Case StrConv(Mid(CmdArgs(i), 2, 1), vbLowerCase)
                        Case "c"
                            ' The guard stops a trailing "/c" without a value from reading past
                            ' the array. For example, {"app", "/c", "15"} looks up patient 15
                            ' after formatting through GetPatientNo.
                            If i < CmdArgs.Length - 1 Then
                                Dim k As KanjyaItem = gr.GetKanjya(gr.GetPatientNo(CLng(CmdArgs(i + 1))), False)
                                If k IsNot Nothing Then
                                    SetPatient(k)
                                End If
                            End If
                    End Select
                ElseIf Mid(CmdArgs(i), 1, 1) = "-" Then
                    Select Case StrConv(Mid(CmdArgs(i), 2, 1), vbLowerCase)
                        Case "c"
                            If i < CmdArgs.Length - 1 Then
                                Dim k As KanjyaItem = gr.GetKanjya(gr.GetPatientNo(CLng(CmdArgs(i + 1))), False)
                                If k IsNot Nothing Then
                                    SetPatient(k)
                                End If
                            End If
                    End Select
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' True only when the base folder is a drive-letter path on a fixed local disk. A UNC path such
    ''' as "\\host\share" has "\" as its second character and returns False, as does a mapped
    ''' network or removable drive.
    ''' </summary>
    Private Function CheckServer() As Boolean
        If Mid(gr.GetBaseFolder, 2, 1) = ":" Then
            Dim inf As IO.DriveInfo

            inf = New IO.DriveInfo(gr.GetBaseFolder.Substring(0, 1))

            If inf.DriveType = IO.DriveType.Fixed Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Runs only on the machine that holds the data locally. If no share named DCF exists, it asks
    ''' net.exe to share the base folder under that name.
    ''' </summary>
    Private Sub CheckShareFolder()
        If CheckServer() = False Then
            Exit Sub
        End If
        ' WMI lists the existing shares, and finding DCF ends the method without starting
        ' anything.
        Using searcher As New System.Management.ManagementObjectSearcher("SELECT * FROM win32_share")
            Dim shares As System.Management.ManagementObjectCollection = searcher.Get()
            For Each share As System.Management.ManagementBaseObject In shares
                If share("Name") = "DCF" Then
                    Exit Sub
                End If
            Next
        End Using
        Try
            Dim psi As New ProcessStartInfo
            Dim sBaseFolder As String = gr.GetBaseFolder()
            ' A trailing backslash is removed because, before the closing quote, it would read as
            ' an escaped quote on the command line. For example, "D:\Data\" is passed as
            ' DCF="D:\Data".
            If sBaseFolder.Substring(sBaseFolder.Length - 1, 1) = "\" Then
                sBaseFolder = sBaseFolder.Substring(0, sBaseFolder.Length - 1)
            End If
            psi.FileName = NFil.GetFullPath(Environment.GetFolderPath(Environment.SpecialFolder.System), "NET.exe")
            psi.Arguments = " SHARE DCF=""" & sBaseFolder & """ /grant:everyone,full"
            ' The RunAs verb requests elevation and only works with UseShellExecute True. A
            ' declined prompt raises an exception that is swallowed.
            psi.Verb = "RunAs"
            psi.UseShellExecute = True
            Process.Start(psi)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' For two KARTE registry settings, sums file sizes under the base folder and queues a storage
    ''' warning. The total is recomputed at most once per day and otherwise read from
    ''' USE_STORAGE_BYTE.
    ''' </summary>
    Private Sub CheckYoryo()
        If gr.regkey.GetValue("KARTE", 0) = KarteEnum.Profit Or gr.regkey.GetValue("KARTE", 0) = KarteEnum.Profit3 Then
            Try
                Dim UseStorageFlg As Boolean = False
                Dim ReadFlg As Boolean = False
                ' A missing or older USE_STORAGE_DATE forces a fresh scan, which then stores both
                ' the byte total and today's date in regkey2.
                If gr.regkey2.GetValue("USE_STORAGE_DATE", "") = "" Then
                    UseStorageFlg = True
                ElseIf gr.regkey2.GetValue("USE_STORAGE_DATE", "") <> Today.ToString("yyyy/MM/dd") Then
                    UseStorageFlg = True
                End If

                Dim SRYO As Double = 0

                If UseStorageFlg = True Then
                    'フォルダ内ファイルサイズ取得
                    Dim diFolder As New IO.DirectoryInfo(gr.GetBaseFolder)
                    Dim sVal As String = ""

                    For Each diFile As IO.FileInfo In diFolder.GetFiles("*", IO.SearchOption.AllDirectories)
                        SRYO += diFile.Length
                    Next

                    gr.regkey2.SetValue("USE_STORAGE_BYTE", CStr(SRYO), Microsoft.Win32.RegistryValueKind.String)
                    gr.regkey2.SetValue("USE_STORAGE_DATE", Today.ToString("yyyy/MM/dd"), Microsoft.Win32.RegistryValueKind.String)
                Else
                    SRYO = CLng(gr.regkey2.GetValue("USE_STORAGE_BYTE", "0"))

                End If
                ' Thresholds in bytes are 10 × 1073741824 = 10737418240 and 9 × 1073741824 =
                ' 9663676416. The Int64 multiplication keeps them from overflowing Integer.
                Dim aw1 As Int64 = 10
                aw1 = aw1 * (1024 * 1024 * 1024)   '１０Ｇ
                Dim aw2 As Int64 = 9
                aw2 = aw2 * (1024 * 1024 * 1024)   '
                Dim WarningMessage As String

                ' Above the upper limit, the notice is marked NoSaveFlg and the method returns, so
                ' only one of the two warnings is ever queued. A total of 9.5 GiB gets only the
                ' advisory below.
                If SRYO > aw1 Then '１０Ｇ以上
                    WarningMessage = ""
                    WarningMessage = "データフォルダのデータ量が増大し、これ以上" & vbCrLf
                    WarningMessage = WarningMessage & vbCrLf
                    WarningMessage = WarningMessage & "保存が行えなくなりました。" & vbCrLf
                    WarningMessage = WarningMessage & vbCrLf
                    WarningMessage = WarningMessage & "増設ハードディスクへ移行をお願い致します。" & vbCrLf
                    WarningMessage = WarningMessage & vbCrLf
                    WarningMessage = WarningMessage & "詳細は、弊社サポートセンターへお問い合わせください。" & vbCrLf
                    WarningMessage = WarningMessage & vbCrLf
                    WarningMessage = WarningMessage & vbCrLf
                    WarningMessage = WarningMessage & "（注意）" & vbCrLf
                    WarningMessage = WarningMessage & vbCrLf
                    WarningMessage = WarningMessage & "増設ハードディスクへ移行するまで達人プラスを起動することは出来ません。"

                    Dim MC As New MessageClass
                    MC.URLFlg = False
                    MC.DontShowID = 0
                    MC.Message = WarningMessage
                    MC.Upgrade = False
                    MC.Title = "データ量警告"
                    MC.URL = ""
                    MC.DontShowBox = False
                    MC.NoSaveFlg = True
                    PushMessage(MC)
                    Exit Sub
                End If

                If SRYO > aw2 Then '9G越えたか
                    WarningMessage = ""
                    WarningMessage = "データフォルダのデータ量が増大しております。" & vbCrLf
                    WarningMessage = WarningMessage & vbCrLf
                    WarningMessage = WarningMessage & "増設ハードディスクへ移行をご検討してください。" & vbCrLf
                    WarningMessage = WarningMessage & vbCrLf
                    WarningMessage = WarningMessage & "詳細は、弊社サポートセンターへお問い合わせください。" & vbCrLf
                    WarningMessage = WarningMessage & vbCrLf
                    WarningMessage = WarningMessage & vbCrLf
                    WarningMessage = WarningMessage & "（注意）" & vbCrLf
                    WarningMessage = WarningMessage & vbCrLf
                    WarningMessage = WarningMessage & "  今後、更にデータ量が増えますと達人プラスの起動が行えなくなります。"
                    Dim MC As New MessageClass
                    MC.URLFlg = False
                    MC.DontShowID = 0
                    MC.Message = WarningMessage
                    MC.Upgrade = False
                    MC.Title = "データ量警告"
                    MC.URL = ""
                    MC.DontShowBox = False
                    PushMessage(MC)
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Queues a reminder to start the program on the server when the expiry date is less than 14
    ''' days away or already past. Expiry today+13 gives today+14 &gt; expiry, so it shows; expiry
    ''' today+14 does not.
    ''' </summary>
    Private Sub CheckYukokigen()

        If DateAdd(DateInterval.Day, 14, Today) > IInfo.YukoKigen Then
            Dim MC As New MessageClass

            MC.URLFlg = False
            MC.DontShowID = 0
            MC.Title = "お知らせ"
            MC.DontShowBox = False
            Dim sb As New StringBuilder
            sb.Append("ライセンス確認の為、カルテサーバにて達人プラスを起動して下さい。")
            sb.Append(vbCrLf)
            sb.Append("起動するとこのメッセージは表示されなくなります。")
            MC.Message = sb.ToString()
            PushMessage(MC)

        End If
    End Sub

    ''' <summary>
    ''' Shows the first line of LOG\{computer name}\AutoBackup.txt as an error notice. A missing
    ''' file or empty first line queues nothing, and Tim_Tick deletes the file when the user ticks
    ''' the box.
    ''' </summary>
    Private Sub CheckAutoBackUpError()
        Dim FilePath As String
        Dim PCName As String = My.Computer.Name

        FilePath = NFil.GetFullPath(gr.GetBaseFolder(), "LOG\" & PCName & "\AutoBackup.txt")
        Dim sVal As String
        If NFil.FileExt(FilePath) Then
            Using sr As IO.StreamReader = New IO.StreamReader(FilePath)
                sVal = sr.ReadLine
                sr.Close()
            End Using
        Else
            sVal = ""
        End If
        If String.IsNullOrEmpty(sVal) = False Then
            Dim MC As New MessageClass
            MC.URLFlg = False
            MC.DontShowID = 0
            MC.Message = sVal
            MC.Upgrade = False
            MC.Title = "自動バックアップエラー"
            MC.URL = ""
            MC.DontShowBox = True
            MC.AutoBackUpErrorFlg = True
            PushMessage(MC)
        End If
    End Sub

    ''' <summary>
    ''' Unless disabled in the base settings, warns when LOG\LastBackup.txt is missing, empty, not a
    ''' date, or older than six days before today.
    ''' </summary>
    Private Sub CheckBackUpError()
        If BS.NotCheckBackup = False Then
            Dim ErrFlg As Boolean
            Dim LastDate As String = ""
            ErrFlg = False
            If NFil.FileExt(gr.GetBaseFolder(), "LOG\LastBackup.txt") Then
                Using sr As IO.StreamReader = New IO.StreamReader(NFil.GetFullPath(gr.GetBaseFolder(), "LOG\LastBackup.txt"), False)
                    LastDate = sr.ReadLine
                    sr.Close()
                End Using
            Else
                ErrFlg = True
            End If
            If String.IsNullOrEmpty(LastDate) Then
                ErrFlg = True
            Else
                LastDate = Replace(LastDate, vbCrLf, "")
                If IsDate(LastDate) = False Then
                    ErrFlg = True
                ElseIf DateAdd(DateInterval.Day, -6, Today) > CDate(LastDate) Then
                    ErrFlg = True
                End If
            End If
            If ErrFlg = True Then
                Dim MC As New MessageClass
                MC.URLFlg = False
                MC.DontShowID = 0
                Dim Msg As String = "１週間以上バックアップが取得されていません" & vbCrLf
                Msg &= "バックアップを取得してください。" & vbCrLf
                Msg &= vbCrLf
                Msg &= "他のシステムでバックアップを行っている場合は、標準設定の基本設定にて「バックアップの確認を行わない」を設定して下さい。" & vbCrLf
                MC.Upgrade = False
                MC.Title = "バックアップエラー"
                MC.URL = ""
                MC.Message = Msg
                MC.DontShowBox = False
                PushMessage(MC)
            End If
        End If
    End Sub

    ''' <summary>
    ''' On the data-holding machine, looks for subfolders of LOG named as eight digits in yyyyMMdd
    ''' form. Any such date later than today queues a notice that closes the application.
    ''' </summary>
    Private Sub CheckLogDate()
        If CheckServer() = False Then
            Exit Sub
        End If
        Dim di As New IO.DirectoryInfo(IO.Path.Combine(gr.GetBaseFolder(), "LOG"))
        If di.Exists = False Then
            Exit Sub
        End If
        For Each dis As IO.DirectoryInfo In di.GetDirectories()
            If dis.Name.Length = 8 AndAlso IsNumeric(dis.Name) Then
                ' The name is reshaped to yyyy/MM/dd so IsDate and CDate can parse it. Eight
                ' digits that do not form a valid date are skipped.
                Dim sDate As String = dis.Name.Substring(0, 4) & "/" & dis.Name.Substring(4, 2) & "/" & dis.Name.Substring(6, 2)
                If IsDate(sDate) AndAlso Today < CDate(sDate) Then
                    Dim MC As New MessageClass
                    MC.URLFlg = False
                    MC.DontShowID = 0
                    MC.Message = "不正なデータが検出されました。達人プラスを終了します。" & vbCrLf & vbCrLf & "詳しくは、サポートセンターまでお問い合わせください。"
                    MC.Upgrade = False
                    MC.Title = "不正検知"
                    MC.URL = ""
                    MC.DontShowBox = False
                    MC.AutoBackUpErrorFlg = False
                    MC.AppEndFlg = True
                    PushMessage(MC)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads a numeric status from the first line of LOG\{computer name}\Cloud.txt and queues an
    ''' explanatory error for any non-zero number. A missing file or empty or non-numeric content
    ''' queues nothing.
    ''' </summary>
    Private Sub CheckCloudBackupMessage()
        Dim FilePath As String
        Dim Msg As String
        Dim PCName As String = My.Computer.Name

        FilePath = NFil.GetFullPath(gr.GetBaseFolder(), "LOG\" & PCName & "\Cloud.txt")
        Dim sVal As String
        If NFil.FileExt(FilePath) Then
            Using sr As IO.StreamReader = New IO.StreamReader(FilePath)
                sVal = sr.ReadLine
                sr.Close()
            End Using
        Else
            sVal = ""
        End If
        Msg = "クラウドバックアップでエラーが発生してます" & vbCrLf & vbCrLf
        If String.IsNullOrEmpty(sVal) = False AndAlso IsNumeric(sVal) And sVal <> "0" Then
            ' Codes 1 to 10 append a specific reason, and code 9 also adds the path of the cloud
            ' backup log folder. Any other non-zero number still produces the notice, with just
            ' the header and the closing advice.
            Select Case CInt(sVal)
                Case 0
                Case 1
                    Msg &= "DCFフォルダが取得できませんでした。(1)"
                Case 2
                    Msg &= "DCFフォルダにアクセスできませんでした。(2)"
                Case 3
                    Msg &= "ログフォルダにアクセスできませんでした。(3)"
                Case 4
                    Msg &= "クラウドバックアップログフォルダを作成できませんでした。(4)"
                Case 5
                    Msg &= "クラウドバックアップ設定情報を取得できませんでした。(5)"
                Case 6
                    Msg &= "クラウドバックアップ設定情報を取得できませんでした。(6)"
                Case 7
                    Msg &= "クラウドサーバへ接続できませんでした。(7)"
                Case 8
                    Msg &= "設定が正しくありません。設定を再度確認して下さい(8)"
                Case 9
                    Msg &= "バックアップは終了しましたが一部エラーが発生しています。(9)"
                    Msg &= vbCrLf
                    Msg &= "ログを確認して下さい"
                    Msg &= vbCrLf
                    Msg &= NFil.GetFullPath(gr.GetBaseFolder(), "LOG\CLOUD_BACKUP")
                Case 10
                    Msg &= "バックアップ先のURLを取得できませんでした。(10)"
            End Select
            Msg &= vbCrLf
            Msg &= vbCrLf
            Msg &= "一時的な失敗の可能性もありますが、数日続く場合はサポートセンターへお問い合わせ下さい"
            Dim MC As New MessageClass
            MC.URLFlg = False
            MC.Message = Msg
            MC.Title = "クラウドバックアップエラー"
            MC.DontShowBox = True
            MC.CloudBackUpErrorFlg = True
            PushMessage(MC)
        End If
    End Sub

    ''' <summary>
    ''' Asks the web service for the current notice ID and queues it as a browser notice at
    ''' MessageUrl &amp; ID &amp; ".html" (ID 12 gives "…12.html"). It skips the notice if the user
    ''' already dismissed it, shown by registry M{ID} set in Tim_Tick.
    ''' </summary>
    Private Sub GetWebMessage()
        ' Url.xml in the application folder supplies the service and page addresses. When it
        ' cannot be loaded, a default UrlItem is used.
        Dim UC As UrlItem = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetApplicationFolder(), "Url.xml"), GetType(UrlItem))
        If UC Is Nothing Then
            UC = New UrlItem
        End If
        Try
            Using client As New Cyvinex.Ref.It6wappClient("CustomBinding_It6wapp", UC.ServerHttpUrl)
                Dim MessageID As Integer = client.GetMessageID()
                If MessageID > 0 Then
                    If (Functions.GetRegData("M" & MessageID, 0)) = 0 Then
                        Dim MC As New MessageClass

                        MC.URLFlg = True
                        MC.DontShowID = MessageID
                        MC.Title = "お知らせ"
                        MC.URL = UC.MessageUrl & MessageID & ".html"
                        MC.DontShowBox = True
                        PushMessage(MC)
                    End If
                End If
                client.Close()
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Opens the patient search through a fresh UIHelper owned by this window, and selects the
    ''' result only when the search reports success.
    ''' </summary>
    Private Sub CmdKarute_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdKarute.Click
        Dim u As New UIHelper(gr, BS)
        u.Owner = Me
        If u.PatientSearch = True Then
            SetPatient(u.KI)
        End If
    End Sub

    Private Sub CmdManual_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdManual.Click
        Try
            Process.Start(NFil.GetFullPath(gr.GetApplicationFolder(), "doc\Manual2.pdf"))
        Catch ex As Exception

        End Try
    End Sub

    Private Sub CmdWeb_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdWeb.Click
        Dim UC As UrlItem = GlobalRegistry.NXmlClass.LoadXmlClass(IO.Path.Combine(IO.Path.GetDirectoryName(Process.GetCurrentProcess.MainModule.FileName), "Url.xml"), GetType(UrlItem))
        If UC Is Nothing Then
            UC = New UrlItem
        End If
        Try
            Process.Start(UC.TatsujinUrl)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Guard for buttons that need a patient. On failure it prompts and returns focus to the number
    ''' box.
    ''' </summary>
    Private Function CheckKanjya() As Boolean
        If KI Is Nothing Then
            MessageBox.Show("患者を選択して下さい")
            tKarute.Focus()
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' One handler for five launcher buttons, dispatched by control name. Each companion program
    ''' gets "/c {formatted patient number} /d {today} /p"; only Medicine.exe may start without a
    ''' patient, with just "/d".
    ''' </summary>
    Private Sub MainButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdPlaque.Click, CmdPocket.Click, CmdKokuJyoho.Click, CmdQuotation.Click, CmdYakujyo.Click
        ' Today is converted to text with the current culture's date format.
        Dim TargDay As String = Today

        Dim btn As Button = CType(sender, Button)
        Select Case btn.Name
            Case "CmdPlaque"
                If CheckKanjya() = False Then Exit Sub
                Dim s As String = NFil.GetFullPath(AppPath, "Plaque.exe")
                Process.Start(s, "/c " & gr.GetPatientNo(KI.KaruteNo) & " /d " & TargDay & " /p")
            Case "CmdPocket"

                If CheckKanjya() = False Then Exit Sub
                Dim s As String = NFil.GetFullPath(AppPath, "Pocket.exe")
                Process.Start(s, "/c " & gr.GetPatientNo(KI.KaruteNo) & " /d " & TargDay & " /p")

            Case "CmdKokuJyoho"
                If CheckKanjya() = False Then Exit Sub
                Dim s As String = NFil.GetFullPath(AppPath, "KokuJyoho.exe")
                Process.Start(s, "/c " & gr.GetPatientNo(KI.KaruteNo) & " /d " & TargDay & " /p")

            Case "CmdQuotation"
                If CheckKanjya() = False Then Exit Sub
                Dim s As String = NFil.GetFullPath(AppPath, "Quotation.exe")
                Process.Start(s, "/c " & gr.GetPatientNo(KI.KaruteNo) & " /d " & TargDay & " /p")

            Case "CmdYakujyo"
                If KI Is Nothing Then
                    Dim s As String = NFil.GetFullPath(AppPath, "Medicine.exe")
                    Process.Start(s, "/d " & TargDay)
                Else
                    Dim s As String = NFil.GetFullPath(AppPath, "Medicine.exe")
                    Process.Start(s, "/c " & gr.GetPatientNo(KI.KaruteNo) & " /d " & TargDay & " /p")

                End If
        End Select
    End Sub

    Private Sub CmdClose_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Opens the patient dialog seeded with KI. A confirmed result without a patient, or with a
    ''' blank record number, clears the selection; otherwise the age is recomputed from the birth
    ''' date before display.
    ''' </summary>
    Private Sub CmdKanjya_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdKanjya.Click
        Dim W As New WinKanjya
        Dim K As String = ""

        If Not KI Is Nothing Then
            K = KI.KaruteNo
        End If
        W.WindowStartupLocation = System.Windows.WindowStartupLocation.CenterOwner
        W.Owner = Me
        W.KI = KI
        W.WindowMode = True
        If W.ShowDialog = True Then
            If W.KI Is Nothing Then
                SetPatient(Nothing)
                tKarute.Focus()
                Exit Sub
            End If
            If String.IsNullOrEmpty(W.KI.KaruteNo) Then
                SetPatient(Nothing)
                tKarute.Focus()
                Exit Sub
            End If
            KI = W.KI
            KI.Nenrei = gr.GetAge(KI.Tanjyobi)
            SetPatient(KI)
        End If
    End Sub

    ''' <summary>
    ''' Counts consecutive failed update checks in the registry and warns from the 11th failure on.
    ''' CheckWebUpdate resets the counter to 0 after a successful install or when no newer version
    ''' exists.
    ''' </summary>
    Private Sub UpdateCheckError()
        Dim ErrCount As Integer = Functions.GetRegData("INTERNET_UP_CHECK_ERROR", 0)

        ErrCount = ErrCount + 1

        Functions.SetRegData("INTERNET_UP_CHECK_ERROR", ErrCount, Microsoft.Win32.RegistryValueKind.DWord)

        If ErrCount > 10 Then
            Dim MC As New MessageClass
            MC.Message = "新しいアップデートを確認できませんでした" & vbCrLf & "インターネット接続を確認して下さい"
            MC.DontShowBox = False
            PushMessage(MC)
        End If
    End Sub

    ''' <summary>
    ''' Single entry point for background threads to queue notices. It locks the same object that
    ''' Tim_Tick locks when popping.
    ''' </summary>
    Private Sub PushMessage(ByVal MC As MessageClass)
        SyncLock MessageTask
            MessageTask.Push(MC)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Once per day (by INTERNET_UP_CHECK_DATE), compares the newest locally recorded version with
    ''' the server's next version. A newer one is downloaded, extracted into master\dSys and logged
    ''' in master\v.xml, then CheckUpdate runs again so the upgrade prompt appears.
    ''' </summary>
    Private Sub CheckWebUpdate()
        Dim V As Single '更新バージョン
        Dim UC As UrlItem = GlobalRegistry.NXmlClass.LoadXmlClass(IO.Path.Combine(IO.Path.GetDirectoryName(Process.GetCurrentProcess.MainModule.FileName), "Url.xml"), GetType(UrlItem))
        If UC Is Nothing Then
            UC = New UrlItem
        End If

        ' Starts from the InstallVersion registry value (6 if missing), replaced below by the
        ' highest numeric folder name under master\dSys when any exist.
        Dim CurrentVersion As Single = gr.regkey.GetValue("InstallVersion", 6)

        Try
            Dim LastUpCheckDate As String = Functions.GetRegData("INTERNET_UP_CHECK_DATE", "")
            If Today.ToString("yyyy/MM/dd") = LastUpCheckDate Then Exit Sub
            Using client As New Cyvinex.Ref.It6wappClient("CustomBinding_It6wapp", UC.ServerHttpUrl)
                Dim sBaseFolder As String
                sBaseFolder = gr.GetBaseFolder
                ' An unreachable base folder counts as a failed check.
                If IO.Directory.Exists(sBaseFolder) Then
                    sBaseFolder = NFil.GetFullPath(sBaseFolder, "master\dSys")
                    '作成
                    If IO.Directory.Exists(sBaseFolder) = False Then
                        Try
                            IO.Directory.CreateDirectory(sBaseFolder)
                        Catch ex As Exception
                        End Try
                    End If
                    If IO.Directory.Exists(sBaseFolder) Then
#Region "今のバージョンを通知している台帳から取得する"
                        Dim FileListCr As New List(Of Single)   '更新ファイルリスト
                        Dim di As New IO.DirectoryInfo(sBaseFolder)
                        Dim dis As IO.DirectoryInfo
                        For Each dis In di.GetDirectories()
                            If IsNumeric(dis.Name) Then
                                FileListCr.Add(dis.Name)
                            End If
                        Next
                        If FileListCr.Count > 0 Then
                            ' Names are sorted as Single values, not as text. Folders "6.2" and
                            ' "6.10" give 6.1 and 6.2, so 6.2 is taken as current.
                            FileListCr.Sort()
                            CurrentVersion = FileListCr(FileListCr.Count - 1)
                        End If
#End Region
                    End If
                Else
                    UpdateCheckError()
                    Exit Sub
                End If

                V = client.GetNextVersion(CurrentVersion)
                ' Only a strictly higher version is downloaded. With current 6.2 and server 6.3,
                ' this writes data6.30.zip to the common application data temp folder and extracts
                ' it to master\dSys\6.30.
                If V > CurrentVersion Then

                    Try
                        Dim z As String '圧縮データ

                        Dim sTmpFolder As String
                        sTmpFolder = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
                        sTmpFolder = IO.Path.Combine(sTmpFolder, "Cyvinex\DE\Temp")
                        Try
                            If IO.Directory.Exists(sTmpFolder) = False Then
                                IO.Directory.CreateDirectory(sTmpFolder)
                            End If
                        Catch ex As Exception
                        End Try

                        Dim BIN() As Byte   'バイナリデータ
                        'ダウンロードデータを保存（テンポラリー）
                        Dim sZipName As String
                        sZipName = IO.Path.Combine(sTmpFolder, "data" & V.ToString("0.00") & ".zip")
                        ' A leftover zip from an earlier attempt is deleted so the new download
                        ' starts from an empty file.
                        If IO.File.Exists(sZipName) Then
                            IO.File.Delete(sZipName)
                        End If
                        ' The service returns the archive as a Base64 string, which is decoded to
                        ' bytes before writing.
                        z = client.GetData(V)
                        BIN = Convert.FromBase64String(z)
                        Dim fs As New IO.FileStream(sZipName, IO.FileMode.Create, IO.FileAccess.Write)
                        fs.Write(BIN, 0, BIN.Length)
                        fs.Close()
                        fs.Dispose()

                        'zipの解凍
                        Dim ExtractFolder As String
                        ExtractFolder = gr.GetBaseFolder()
                        ExtractFolder = NFil.GetFullPath(ExtractFolder, "master\dSys\" & V.ToString("0.00"))
                        If IO.Directory.Exists(ExtractFolder) = False Then
                            Try
                                IO.Directory.CreateDirectory(ExtractFolder)
                            Catch ex As Exception
                            End Try
                        End If
                        Dim zip As New Ionic.Zip.ZipFile(sZipName)
                        Dim ZipCheck As Boolean
                        ZipCheck = False
                        Try
                            ' Extraction happens only if every entry resolves inside the target
                            ' folder. Otherwise, or on any extraction error, ZipCheck stays False
                            ' and nothing is recorded.
                            If EntriesStayInFolder(zip, ExtractFolder) Then
                                zip.ExtractAll(ExtractFolder, Ionic.Zip.ExtractExistingFileAction.OverwriteSilently)
                                ZipCheck = True
                            End If
                        Catch ex As Exception
                            ZipCheck = False
                        End Try
                        zip.Dispose()
                        If ZipCheck = True Then
                            Functions.SetRegData("INTERNET_UP_CHECK_ERROR", 0, Microsoft.Win32.RegistryValueKind.DWord)  '更新チェックエラーをクリア
                            Dim VL As List(Of VersionItem)
                            VL = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder, "master\v.xml"), GetType(List(Of VersionItem)))
                            If VL Is Nothing Then
                                VL = New List(Of VersionItem)
                            End If
                            ' The pair (version before, version after) is appended to
                            ' master\v.xml. CheckUpdate matches OldVersion against the installed
                            ' Version to decide whether to prompt.
                            VL.Add(New VersionItem(CurrentVersion, V))
                            GlobalRegistry.NXmlClass.SaveXmlClass(NFil.GetFullPath(gr.GetBaseFolder, "master\v.xml"), VL, GetType(List(Of VersionItem)), False)
                            CheckUpdate()
                        End If

                    Catch ex As Exception
                        UpdateCheckError()
                    End Try
                Else

                    ' The check date is stored only on this no-newer-version path, so after a
                    ' download the check runs again at the next start on the same day.
                    Functions.SetRegData("INTERNET_UP_CHECK_ERROR", 0, Microsoft.Win32.RegistryValueKind.DWord)
                    Functions.SetRegData("INTERNET_UP_CHECK_DATE", Today.ToString("yyyy/MM/dd"), Microsoft.Win32.RegistryValueKind.String)
                End If
                client.Close()
            End Using
        Catch ex As Exception
            UpdateCheckError()
        End Try
    End Sub

    ''' <summary>
    ''' Returns False as soon as one entry's resolved path falls outside the folder. An entry named
    ''' "..\x.dll" resolves above the folder and fails.
    ''' </summary>
    Private Function EntriesStayInFolder(ByVal zip As Ionic.Zip.ZipFile, ByVal folder As String) As Boolean
        ' The base is normalized to end in exactly one separator, so a sibling such as "...\6.30x"
        ' cannot pass the StartsWith test for "...\6.30".
        Dim baseFull As String = IO.Path.GetFullPath(folder).TrimEnd(IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
        For Each entry As Ionic.Zip.ZipEntry In zip
            Dim target As String = IO.Path.GetFullPath(IO.Path.Combine(baseFull, entry.FileName))
            If Not target.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase) Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Queues an upgrade question for each entry in master\v.xml whose OldVersion equals the
    ''' installed Version, with a non-numeric or missing Version counting as 6. No file means no
    ''' prompt, and several matching entries queue several prompts.
    ''' </summary>
    Private Sub CheckUpdate()
        Dim VL As List(Of VersionItem) = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder, "master\v.xml"), GetType(List(Of VersionItem)))
        Dim NowVersion As String
        Dim NowVersionD As Single

        NowVersion = gr.regkey.GetValue("Version", "6")  '今のバージョン
        NowVersionD = 6
        If VL Is Nothing Then
            Exit Sub
        End If
        If IsNumeric(NowVersion) Then
            NowVersionD = CSng(NowVersion)
        Else
            NowVersionD = 6
        End If

        For Each V As VersionItem In VL
            If V.OldVersion = NowVersionD Then
                Dim M As New MessageClass
                M.URLFlg = False
                M.DontShowID = 0
                M.Message = "新しいバージョンがあります。" & vbCrLf & "今すぐアップグレードしますか"
                M.Upgrade = True
                M.Title = "バージョンアップ"
                M.URL = ""
                M.DontShowBox = False
                PushMessage(M)
            End If
        Next

    End Sub

End Class
