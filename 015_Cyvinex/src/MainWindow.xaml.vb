' The main window lets staff choose a patient, asks a JSON web API whether that patient already
' has a registration, and lets them send, delete or print it. The Loaded handler reads the API
' base address from the registry, logs in with the clinic's PID and TvmCode to get ClinicId, and
' only then starts the timers, so every later request assumes IInfo and ClinicId are already set.
' Command-line switches come either from this process's own arguments or from a second instance
' through RemoteEventRecieved, which stores them in NewInstance for the two-second timer to apply.
' When the registry value TVM_PC is 1, closing only minimizes the window, and a five-minute timer
' fetches pending videos and reports each one in a tray balloon.
Imports System.IO
Imports System.Text
Imports System.Net.Http
Imports System.Net.Http.Formatting
Imports System.Windows
Imports System.Windows.Input

Public Class MainWindow

    Private gr As GlobalRegistry = New GlobalRegistry(False, True, False, False)
    ''' <summary>
    ''' Taken from gr and handed on to UI and to the print window, so they all share one settings
    ''' object.
    ''' </summary>
    Private BS As BaseSettingInfo = gr.BS
    ''' <summary>
    ''' The patient currently shown, or Nothing when none is chosen; the print, send and delete
    ''' handlers refuse to run while it is Nothing.
    ''' </summary>
    Private KI As KanjyaItem
    Private UI As UIHelper = New UIHelper(gr, BS)
    ''' <summary>
    ''' Arguments passed on by a second instance; Tim_Tick applies them and sets this back to
    ''' Nothing.
    ''' </summary>
    Private NewInstance() As String
    ''' <summary>
    ''' Set in MainWindow_Loaded, which exits the process if it is Nothing or has no TvmCode, so
    ''' later handlers use it without checking.
    ''' </summary>
    Private IInfo As IINInfo

    '' <summary>
    ''Tvmホームページ参照値
    ''</summary>
    Private Const TvmUrl As String = "https://tvm.example/api/"

    Private Tvm As TvmClient = New TvmClient(gr)

    ''' <summary>
    ''' Filled from the CID returned by TPLogin; each request converts it back with CInt.
    ''' </summary>
    Private ClinicId As String

    ''' <summary>
    ''' Registers the second-instance handler, builds the tray icon with the "cMenu" context menu,
    ''' and loads Master\TvmBiko.xml if it exists; otherwise BikoM stays Nothing and is passed to
    ''' WinBikoSelect as is.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        AddHandler SingleInstanceHelper.SingleInstanceApp.RemoteObject.Received, AddressOf RemoteEventRecieved

        Dim IconUri As Uri = New Uri("pack://application:,,,/TvmRelay;component/Icon.ico", UriKind.Absolute)
        _notify = New NotifyIconEx.NotifyIconEx(IconUri, "お口を録画", CType(Me.FindResource("cMenu"), Controls.ContextMenu))

        If NFil.FileExt(gr.GetBaseFolder(), "Master\TvmBiko.xml") Then
            BikoM = CType(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\TvmBiko.xml"), GetType(List(Of BikoMasterItem))), List(Of BikoMasterItem))
        Else
            BikoM = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Any exception from Tvm.GetItem is shown in a message box and swallowed, and a Nothing result
    ''' becomes a fresh ReturnData, so callers can read its fields without a null check.
    ''' </summary>
    Public Async Function GetItem(ByVal Url As String, ld As RequesutData) As Task(Of ReturnData)
        Dim rtn As ReturnData
        Try
            rtn = Nothing
            rtn = Await Tvm.GetItem(Url, ld)
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString)
        End Try
        If rtn Is Nothing Then
            rtn = New ReturnData
        End If

        Return rtn

    End Function

    ''' <summary>
    ''' An Async Sub, so callers do not wait for it. When k is Nothing, it clears the patient fields
    ''' and returns without changing which buttons are visible.
    ''' </summary>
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

        ld.CID = CInt(ClinicId)
        ' Sent as TPSend sends it, as a number: "00123" is "123".
        ld.KaruteNo = Val(tKarute.Text)

        ' A Date compared with Nothing tests for the default date. Without a birthday no TPCheck
        ' request is made, and all three action buttons are hidden so nothing can be sent.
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

        ' An Int1 of 1 means the patient is already registered: Str2 is shown as the registration
        ' date and Str1 as the explanation text. Any error, or any other Int1, leaves only the
        ' send button visible.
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
        ' The base address must be in place before GetItem is first called, so this is the first
        ' step of startup.
        Tvm.Client.BaseAddress = New Uri(CStr(gr.regkey.GetValue("TvmUrl", TvmUrl)))
        Tvm.Client.DefaultRequestHeaders.Accept.Clear()
        Tvm.Client.DefaultRequestHeaders.Accept.Add(New Headers.MediaTypeWithQualityHeaderValue("application/json"))

        IInfo = gr.GetIinInfo

        ' Without the clinic's Iin.xml there is no TVM code either.
        If IInfo Is Nothing OrElse String.IsNullOrEmpty(IInfo.TvmCode) Then
            MessageBox.Show("Tvmコード未登録", "確認", MessageBoxButton.OK, MessageBoxImage.Error)
            System.Environment.Exit(0)
        End If

        ' A set LightFlg ends the program in the same way as a missing TVM code.
        If IInfo.LightFlg Then
            MessageBox.Show("ライトエラー", "確認", MessageBoxButton.OK, MessageBoxImage.Error)
            System.Environment.Exit(0)

        End If


        Dim ld As RequesutData = New RequesutData
        ld.PID = IInfo.PID
        ld.Pass = IInfo.TvmCode

        Dim Rtn As ReturnData = Await GetItem("TPLogin", ld)

        ' The login's only check is CID; a value of 0, which includes a failed request, ends the
        ' program.
        If Rtn.CID = 0 Then

            MessageBox.Show("クリニックID取得失敗", "確認", MessageBoxButton.OK, MessageBoxImage.Error)
            System.Environment.Exit(0)
        End If

        ClinicId = Rtn.CID

        ' Tim starts only after ClinicId is known, so switches from another instance are never
        ' applied before the login has finished.
        Tim.Interval = New TimeSpan(0, 0, 2)
        Tim.IsEnabled = True

        If gr.regkey.GetValue("TVM_PC", 0) = 1 Then
            Tim2.Interval = New TimeSpan(0, 5, 0)
            Tim2.Start()
        End If

        ' Element 0 is the program path, which is why SetSwitch starts scanning at index 1.
        SetSwitch(System.Environment.GetCommandLineArgs)

    End Sub

    ''' <summary>
    ''' Only stores the arguments. A newer set replaces any set that Tim_Tick has not yet applied.
    ''' </summary>
    Public Sub RemoteEventRecieved(ByVal sender As Object, ByVal e As singleinstancehelper.RemoteObject.RemoteEventArgs)

        NewInstance = e.CommandArgs

    End Sub

    Private Sub CmdKarute_Click(sender As Object, e As RoutedEventArgs) Handles CmdKarute.Click
        Dim PatientUI As UIHelper = New UIHelper(gr, BS)
        PatientUI.Owner = Me
        If PatientUI.PatientSearch Then

            SetPatient(PatientUI.KI)
        End If

    End Sub

    ''' <summary>
    ''' Only the first character after "/" is read, so "/close" acts like "/c". Example: for {exe,
    ''' "/c", "123", "/m"}, "/c" loads patient 123 and restores the window, "123" is skipped because
    ''' it has no slash, and "/m" then minimizes. A "/c" given as the last argument is ignored.
    ''' </summary>
    Public Sub SetSwitch(CmdArgs() As String)
        Dim i As Integer
        Dim kc As KanjyaItem
        Dim sw As String

        If CmdArgs.Length <= 1 Then
            Exit Sub
        End If
        For i = 1 To CmdArgs.Length - 1
            If Mid(CmdArgs(i), 1, 1) = "/" Then

                sw = StrConv(Mid(CmdArgs(i), 2, 1), VbStrConv.Lowercase)
                Select Case sw
                    Case "c"

                        If i < CmdArgs.Length - 1 Then
                            kc = gr.GetKanjya(gr.GetPatientNo(CLng(CmdArgs(i + 1))), False)
                            If kc IsNot Nothing Then
                                SetPatient(kc)
                            End If
                            Me.WindowState = WindowState.Normal
                        End If
                    Case "e"
                        ' EndFlg makes MainWindow_Closing allow the close instead of minimizing.
                        EndFlg = True
                        Me.Close()
                    Case "m"
                        Me.WindowState = WindowState.Minimized
                        Me.ShowInTaskbar = False
                End Select
            End If
        Next

    End Sub

    ''' <summary>
    ''' The timer is stopped while the arguments are applied, because message boxes shown along the
    ''' way keep the dispatcher running and could start another tick.
    ''' </summary>
    Private Sub Tim_Tick(sender As Object, e As EventArgs) Handles Tim.Tick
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

    ''' <summary>
    ''' Opens WinKanjya with the full record of the current patient. If it returns OK with no
    ''' patient or an empty KaruteNo, the selection is cleared; a cancel leaves it unchanged.
    ''' </summary>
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

    ''' <summary>
    ''' Enter with numeric text looks up that chart number, and gr.LastError is shown only when the
    ''' DEBUG registry value is 1. A blank patient name is treated as not found and puts back the
    ''' previous number. Empty or non-numeric text clears the patient.
    ''' </summary>
    Private Sub tKarute_KeyDown(sender As Object, e As KeyEventArgs) Handles tKarute.KeyDown
        Dim kik As KanjyaItem

        If e.Key = Key.Enter Then
            If tKarute.Text <> "" AndAlso IsNumeric(tKarute.Text) Then

                kik = gr.GetKanjya(tKarute.Text, False)
                If gr.LastError <> "" Then


                    If gr.regkey.GetValue("DEBUG", 0) = 1 Then
                        MessageBox.Show(gr.LastError)
                    End If

                End If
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

    ''' <summary>
    ''' Separates a real exit (the menu or the "/e" switch) from the window's close button when
    ''' TVM_PC is 1.
    ''' </summary>
    Dim EndFlg As Boolean = False

    Private WithEvents Tim As System.Windows.Threading.DispatcherTimer = New System.Windows.Threading.DispatcherTimer
    Private WithEvents Tim2 As System.Windows.Threading.DispatcherTimer = New System.Windows.Threading.DispatcherTimer

    ''' <summary>
    ''' With TVM_PC = 1, closing is cancelled and the window is minimized, so polling goes on. The
    ''' tray icon is disposed only when the window really closes.
    ''' </summary>
    Private Sub MainWindow_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing

        If gr.regkey.GetValue("TVM_PC", 0) = 1 AndAlso EndFlg = False Then
            e.Cancel = True
            Me.WindowState = WindowState.Minimized
        Else

            _notify.Dispose()
        End If

    End Sub

    Private Sub MenuItem_Show_Click(sender As Object, e As RoutedEventArgs)
        Me.WindowState = WindowState.Normal
    End Sub

    Private Sub MenuItem_Exit_Click(sender As Object, e As RoutedEventArgs)
        EndFlg = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' A minimized window leaves the taskbar, and the tray menu's Show item restores it.
    ''' </summary>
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

    ''' <summary>
    ''' Edits the explanation text through the BikoM list. Cancelling leaves tSyosai unchanged.
    ''' </summary>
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

    ''' <summary>
    ''' The print window receives this window's shared gr, BS and UI objects, and Preview is called
    ''' before it is shown.
    ''' </summary>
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

    ''' <summary>
    ''' IsNumeric is checked first so that CInt on the chart number cannot fail. On success, the
    ''' registration date shown is today's local date, not a value returned by the server.
    ''' </summary>
    Async Private Sub CmdSend_Click(sender As Object, e As RoutedEventArgs) Handles CmdSend.Click

        If String.IsNullOrEmpty(tKarute.Text) Then
            MessageBox.Show("患者を選択してください")
            Exit Sub
        End If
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

            tTorokubi.Text = "登録日：" & Today.ToString("yyyy/MM/dd")
            CmdSend.Visibility = Windows.Visibility.Hidden
            MessageBox.Show("登録しました", "成功")
        End If

    End Sub

    ''' <summary>
    ''' A delete is a TPSend request with DeleteFlg = 1. The screen returns to the unregistered
    ''' state whether or not an error came back.
    ''' </summary>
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

    ''' <summary>
    ''' The timer is paused for the whole run so that slow downloads do not overlap the next poll.
    ''' One request object is reused, with its session, video and date overwritten for each item. If
    ''' SaveVideo returns Nothing, no TPComplete is sent for that item. An exception skips only the
    ''' item that raised it.
    ''' </summary>
    Private Async Sub Tim2_Tick(sender As Object, e As EventArgs) Handles Tim2.Tick
        Dim Rtn As ReturnData
        Dim rq As RequesutData

        Tim2.IsEnabled = False
        rq = New RequesutData
        rq.PID = IInfo.PID
        rq.Pass = IInfo.TvmCode
        rq.CID = CInt(ClinicId)

        Rtn = Await GetItem("TPGetList", rq)
        If Rtn.DataList IsNot Nothing Then
            For Each d In Rtn.DataList
                rq.SeddionId = d.SESSION_ID
                rq.VideoId = d.VIDEO_ID
                rq.Torokubi = d.TOROKUBI

                Try
                    Dim k As KanjyaItem = Await Tvm.SaveVideo(d)
                    If k Is Nothing Then
                        Continue For
                    End If

                    Dim rtn2 As ReturnData = Await GetItem("TPComplete", rq)

                    _notify.ShowBalloonTip(1000, "お口を録画ビデオファイル受信", k.KaruteNo & " " & k.KanjyaMei, NotifyIconEx.ToolTipIconEx.Info)
                Catch ex As Exception
                End Try
            Next
        End If

        Tim2.IsEnabled = True
    End Sub


End Class
