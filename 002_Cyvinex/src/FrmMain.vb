' A settings form for a scheduled cloud backup, which keeps its values in two registry keys
' reached through GlobalRegistry. The constructor builds that registry object and ends the process
' if the clinic info or its PID is missing. Load then checks the data folder and fills the
' controls. DataSave checks the extension list and writes the settings, and CmdReMake registers a
' daily Windows task through schtasks.exe that runs CloudRunCheckOut.exe. FormClosing writes the
' backup-enabled flag and resets the result value, whether or not Save was pressed.
Imports BaseSetting
Imports System.IO
Imports System.Text

Public Class FrmMain
    ''' <summary>
    ''' Created in New before Load runs; every handler reads or writes settings through its regkey
    ''' and regkey2 keys.
    ''' </summary>
    Private gr As GlobalRegistry
    Private BS As BaseSettingInfo
    ''' <summary>
    ''' Its PID must be non-empty for the form to open, and DataSave copies it to
    ''' CLOUD_BACKUP_SUPPORT_NO.
    ''' </summary>
    Private IInfo As IINInfo
    ''' <summary>
    ''' Set by the change handlers and cleared again at the end of Load.
    ''' </summary>
    Private ReMakeCloudTasks As Boolean = False

    ''' <summary>
    ''' The Win32 call returns the length it wrote, or 0 on failure, for example when the file does
    ''' not exist.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("kernel32.dll", EntryPoint:="GetShortPathName", CharSet:=System.Runtime.InteropServices.CharSet.Auto)>
    Private Shared Function GetShortPathName( _
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPTStr)> ByVal lpszLongPath As String, _
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPTStr)> ByVal lpszShortPath As System.Text.StringBuilder, _
        ByVal cchBuffer As Integer) As Integer
    End Function
    ''' <summary>
    ''' Converts a path to its 8.3 short form so the /TR argument to schtasks carries no spaces. It
    ''' throws when the API returns 0, and the caller catches that and keeps the long path.
    ''' </summary>
    Private Function GetShortPath(path As String) As String
        Dim sb As New System.Text.StringBuilder(512)
        Dim retVal As Integer

        retVal = GetShortPathName(path, sb, sb.Capacity)
        If retVal = 0 Then
            Throw New Exception("短いファイル名の取得に失敗しました。")
        End If

        Return sb.ToString()
    End Function

    Private Sub CmdReMake_Click(sender As System.Object, e As System.EventArgs) Handles CmdReMake.Click
        ' A time must be chosen because the /ST argument is built from the selected item.
        If CmbCloudBackupTime.SelectedIndex = -1 Then
            MessageBox.Show("バックアップの開始時間を入力して下さい。")
            Exit Sub
        End If

        ' Only asks when a previous backup date is stored. Writing "" returns the value to the
        ' same state this check treats as "never backed up".
        If gr.regkey2.GetValue("LAST_CLOUD_BACKUP_DATE", "") <> "" Then
            If MessageBox.Show("次回全患者の全てのデータをバックアップ対象としますか" & vbCrLf & _
                               "毎日のバックアップは変更点のみをバックアップ対象としています。" & vbCrLf & _
                               "全データを選択された場合、データ量によっては数日かかる可能性があります。", "確認", _
                               MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                gr.regkey2.SetValue("LAST_CLOUD_BACKUP_DATE", "", Microsoft.Win32.RegistryValueKind.String)
            End If
        End If
        Dim folder As String
        ' schtasks.exe is taken from the system folder rather than found through PATH.
        folder = Environment.GetFolderPath(Environment.SpecialFolder.System)
        Dim filepath As String
        filepath = IO.Path.Combine(folder, "schtasks.exe")
        If File.Exists(filepath) Then
            Dim ps As New System.Diagnostics.Process()
            ps.StartInfo.FileName = filepath
            ' Shell execution must be off for standard output to be redirected.
            ps.StartInfo.UseShellExecute = False
            ps.StartInfo.RedirectStandardOutput = True
            ps.StartInfo.RedirectStandardInput = False
            '起動するウィンドウを表示しないようにする
            ps.StartInfo.CreateNoWindow = True
            Dim results As String

            Dim sb As New System.Text.StringBuilder
            filepath = IO.Path.Combine(gr.GetApplicationFolder(), "CloudRunCheckOut.exe")
            Try
                ' If shortening fails, the long path is still used, inside the quotes added below.
                filepath = GetShortPath(filepath)
            Catch ex As Exception

            End Try
            ' With 2:00 PM selected, the arguments read "/create /TN DCFCloudBackUp  /SC DAILY /TR
            ' "<path>" /ST 14:00 /SD <today> /F  /RL HIGHEST". /F replaces an existing task of the
            ' same name, so pressing the button again overwrites the task instead of failing.
            sb.Append("/create /TN DCFCloudBackUp ")
            sb.Append(" /SC DAILY")
            sb.Append(" /TR """ + filepath + """")
            ' The items are parsed as times and written in 24-hour form, so "2:30 PM" becomes
            ' "14:30".
            sb.Append(" /ST " + CDate(CmbCloudBackupTime.SelectedItem).ToString("HH:mm"))
            ' The "/" in a .NET format string is the current culture's date separator, so the
            ' start date follows the machine's date settings.
            sb.Append(" /SD " + Today.ToString("yyyy/MM/dd"))
            sb.Append(" /F ")
            sb.Append(" /RL HIGHEST ")
            ps.StartInfo.Arguments = sb.ToString
            ps.Start()

            'すぐ下の行で待機する
            results = ps.StandardOutput.ReadToEnd()

            ' Output is read to the end before waiting. Waiting first can deadlock once the child
            ' fills the redirected pipe.
            ps.WaitForExit()
            Dim ExitCode As Integer
            ExitCode = ps.ExitCode
            ps.Close()
            ps.Dispose()
            ' Any positive exit code counts as failure, and schtasks' own output is appended to
            ' the message for support.
            If ExitCode > 0 Then
                MessageBox.Show("バックアップタスクの登録に失敗しました。" + vbCrLf + "何度も失敗する場合はサポートセンターへお問い合わせください" + vbCrLf + "-----------------------------------------" + results, "")
            Else
                ' The index is stored as a string. Load assigns it straight back to SelectedIndex,
                ' so it must stay within 0 to 22. Mono's registry takes only a String for that kind.
                gr.regkey.SetValue("CLOUD_BACKUP_TIME_INDEX", CStr(CmbCloudBackupTime.SelectedIndex), Microsoft.Win32.RegistryValueKind.String)
                ' Only reached after the task was created, so the stored time index always matches
                ' a registered task.
                MessageBox.Show("タスクスケジューラを起動します。確認してください（スケジュール名：DCFCloudBackUp）")
                System.Diagnostics.Process.Start("Taskschd.msc")
            End If
        Else
            MessageBox.Show("タスクスケジューラが存在しません", "")
        End If
    End Sub

    ''' <summary>
    ''' Each of these change handlers only raises ReMakeCloudTasks.
    ''' </summary>
    Private Sub CmbCloudBackupTime_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles CmbCloudBackupTime.SelectedIndexChanged
        ReMakeCloudTasks = True
    End Sub

    Private Sub ChkCloudBackup_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles ChkCloudBackup.CheckedChanged
        ReMakeCloudTasks = True
    End Sub

    Private Sub ChkCloudBackupPicture_CheckedChanged(sender As System.Object, e As System.EventArgs)
        ReMakeCloudTasks = True
    End Sub

    Private Sub FrmMain_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Booleans stored as DWord become 1 or 0, which Load turns back into Checked.
        gr.regkey2.SetValue("CLOUD_BACKUP_RESULT", 0, Microsoft.Win32.RegistryValueKind.DWord)
        gr.regkey.SetValue("CLOUD_BACKUP", ChkCloudBackup.Checked, Microsoft.Win32.RegistryValueKind.DWord)
    End Sub

    Private Sub FrmMain_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Without a base folder, or if it cannot be reached, the process ends before any control
        ' is filled.
        If gr.GetBaseFolder() = "" Then
            MessageBox.Show("初期設定を行ってください(Not Found BaseFolder)")
            Environment.Exit(0)
        End If
        If Directory.Exists(gr.GetBaseFolder) = False Then
            MessageBox.Show("データフォルダにアクセスできませんでした")
            Environment.Exit(0)
        End If
        BS = gr.GetBaseSetting
        '********************設定値の読み込み**********************
        CmbCloudBackupTime.SelectedIndex = gr.regkey.GetValue("CLOUD_BACKUP_TIME_INDEX", "-1")
        ChkCloudBackup.Checked = gr.regkey.GetValue("CLOUD_BACKUP", 0)
        ChkThum.Checked = gr.regkey.GetValue("CLOUD_BACKUP_THUM", 0)
        tCBChkNo.Text = gr.regkey.GetValue("CLOUD_BACKUP_CHK_NO", "")
        tExtention.Text = gr.regkey.GetValue("CLOUD_BACKUP_EXT", ".xml,.csv,.jpg,.avi")
        ChkOld.Checked = gr.regkey.GetValue("CLOUD_BACKUP_OLD_FLG", 0)
        ChkExtAll.Checked = gr.regkey.GetValue("CLOUD_BACKUP_ALL_EXT_FLG", 0)
        ' DataSave stores "" when the old-data option is off, so the picker then falls back to
        ' five years before today.
        If IsDate(gr.regkey.GetValue("CLOUD_BACKUP_OLD_DATE", "")) Then
            tDate.Value = gr.regkey.GetValue("CLOUD_BACKUP_OLD_DATE", "")
        Else
            tDate.Value = DateAdd(DateInterval.Year, -5, Today())
        End If
        ' The assignments above fire the change handlers, so the flag is cleared here to ignore
        ' those load-time changes.
        ReMakeCloudTasks = False
    End Sub

    ''' <summary>
    ''' Any failure here, including a missing IIN record or an empty PID, shows a message and ends
    ''' the process before the form is shown.
    ''' </summary>
    Public Sub New()
        '********************初期設定**********************
        Call InitializeComponent()
        Try
            Me.gr = New GlobalRegistry(True, False, False)
            IInfo = gr.GetIinInfo
            If IInfo Is Nothing Then Throw New Exception
            If IInfo.PID = "" Then Throw New Exception
        Catch ex As Exception
            MessageBox.Show("初期設定を行ってください")
            Environment.Exit(0)
        End Try
    End Sub


    ''' <summary>
    ''' Appends whichever of .xml, .csv, .jpg and .avi are missing. ".pdf" becomes
    ''' ".pdf,.xml,.csv,.jpg,.avi", and an empty box becomes ",.xml,.csv,.jpg,.avi" before the
    ''' leading comma is removed.
    ''' </summary>
    Private Sub CmdAll_Click(sender As System.Object, e As System.EventArgs) Handles CmdAll.Click
        Dim st As String, AviFlg As Boolean, XmlFlg As Boolean, CsvFlg As Boolean
        Dim tmpExt() As String
        ' Entries are lowercased and trimmed, so ".XML, .jpg" gives ".xml" and ".jpg", and ".jpg"
        ' counts as present.
        tmpExt = StrConv(tExtention.Text, VbStrConv.Lowercase).Split(",")
        XmlFlg = False
        CsvFlg = False
        AviFlg = False
        Dim AllPicFlg As Boolean = False
        For Each st In tmpExt
            st = st.Trim()
            '動画ファイル
            If st = ".avi" Then
                AviFlg = True
            End If
            If st = ".jpg" Then
                AllPicFlg = True
            End If


            If st = ".xml" Then
                XmlFlg = True
            End If
            If st = ".csv" Then
                CsvFlg = True
            End If
        Next
        If XmlFlg = False Then
            tExtention.Text += ",.xml"
        End If
        If CsvFlg = False Then
            tExtention.Text += ",.csv"
        End If
        If AllPicFlg = False Then
            tExtention.Text += ",.jpg"
        End If
        If AviFlg = False Then
            tExtention.Text += ",.avi"
        End If
        ' Only an empty starting text produces a leading comma here. By this point the text is
        ' never empty, so Substring cannot fail.
        If tExtention.Text.Substring(0, 1) = "," Then
            tExtention.Text = tExtention.Text.Substring(1, tExtention.Text.Length - 1)
        End If


    End Sub


    Private Sub CmdSave_Click(sender As System.Object, e As System.EventArgs) Handles CmdSave.Click
        '---------------------データ保存--------------------------------
        If DataSave() Then
            MessageBox.Show("保存しました")
        Else
            MessageBox.Show("処理を中断しました")
        End If
    End Sub
    ''' <summary>
    ''' Returns False, without writing anything, on a bad extension or on any cancel in the prompts.
    ''' Each entry may contain at most one period: ".jpg" splits into two parts and passes, while
    ''' ".tar.gz" splits into three and stops the save.
    ''' </summary>
    Private Function DataSave() As Boolean
        '拡張子に改行がある場合の対策
        tExtention.Text = Replace(tExtention.Text, vbCr, "")
        tExtention.Text = Replace(tExtention.Text, vbLf, "")
        tExtention.Text = Replace(tExtention.Text, vbTab, "")
        Dim st As String, JpgFlg As Boolean, AviFlg As Boolean, XmlFlg As Boolean
        Dim tmpExt() As String
        Dim PeriodSplit() As String
        tmpExt = StrConv(tExtention.Text, VbStrConv.Lowercase).Split(",")
        JpgFlg = False
        XmlFlg = False
        AviFlg = False
        For Each st In tmpExt
            st = st.Trim()
            '動画ファイル
            If st = ".avi" Then
                AviFlg = True
            End If
            If st = ".jpg" Then
                JpgFlg = True
            End If
            If st = ".xml" Then
                XmlFlg = True
            End If

            PeriodSplit = st.Split(".")
            If PeriodSplit.Length > 2 Then
                MessageBox.Show("拡張子に不正な情報が含まれています")
                Return False
            End If
        Next
        ' When every extension is selected, the required entries are not enforced, though the
        ' period check above has already run.
        If ChkExtAll.Checked = False Then
            If XmlFlg = False Then
                tExtention.Text += ",.xml"
            End If


            ' Yes keeps the list without images, No offers to add ".jpg" (Cancel there aborts),
            ' and Cancel aborts at once. The .avi prompt below works the same way.
            If JpgFlg = False Then
                Select Case MessageBox.Show("画像情報はクラウドバックアップ対象に含まれていません。よろしいですか", "", _
                                    MessageBoxButtons.YesNoCancel)
                    Case Windows.Forms.DialogResult.No
                        If MessageBox.Show("画像情報を加えてもよろしいですか", "", _
                                           MessageBoxButtons.OKCancel) = Windows.Forms.DialogResult.OK Then
                            tExtention.Text += ",.jpg"
                        Else
                            MessageBox.Show("処理を中断しました")
                            Return False
                        End If
                    Case Windows.Forms.DialogResult.Cancel
                        Return False
                End Select
            End If
            If AviFlg = False Then
                Select Case MessageBox.Show("動画情報はクラウドバックアップ対象に含まれていません。よろしいですか", "", _
                                   MessageBoxButtons.YesNoCancel)
                    Case Windows.Forms.DialogResult.No
                        If MessageBox.Show("動画情報を加えてもよろしいですか", "", _
                                           MessageBoxButtons.OKCancel) = Windows.Forms.DialogResult.OK Then
                            tExtention.Text += ",.avi"
                        Else
                            MessageBox.Show("処理を中断しました")
                            Return False
                        End If
                    Case Windows.Forms.DialogResult.Cancel
                        Return False
                End Select
            End If
        End If
        ' Registry writes start only after every prompt has passed, so an aborted save leaves the
        ' stored settings untouched.
        gr.regkey.SetValue("CLOUD_BACKUP_ALL_EXT_FLG", ChkExtAll.Checked, Microsoft.Win32.RegistryValueKind.DWord)

        gr.regkey.SetValue("CLOUD_BACKUP_CHK_NO", tCBChkNo.Text, Microsoft.Win32.RegistryValueKind.String)

        gr.regkey.SetValue("CLOUD_BACKUP_SUPPORT_NO", IInfo.PID, Microsoft.Win32.RegistryValueKind.String)

        gr.regkey.SetValue("CLOUD_BACKUP_EXT", tExtention.Text, Microsoft.Win32.RegistryValueKind.String)

        gr.regkey.SetValue("CLOUD_BACKUP_THUM", ChkThum.Checked, Microsoft.Win32.RegistryValueKind.DWord)
        ' Writing "" for the date when the option is off is what makes Load fall back to its
        ' five-year default.
        If ChkOld.Checked = True Then
            gr.regkey.SetValue("CLOUD_BACKUP_OLD_FLG", 1, Microsoft.Win32.RegistryValueKind.DWord)
            gr.regkey.SetValue("CLOUD_BACKUP_OLD_DATE", tDate.Value.ToString("yyyy/MM/dd"), Microsoft.Win32.RegistryValueKind.String)

        Else
            gr.regkey.SetValue("CLOUD_BACKUP_OLD_FLG", 0, Microsoft.Win32.RegistryValueKind.DWord)
            gr.regkey.SetValue("CLOUD_BACKUP_OLD_DATE", "", Microsoft.Win32.RegistryValueKind.String)

        End If
        Return True
    End Function

    Private Sub CmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles CmdCancel.Click
        Call Close()
    End Sub

    Private Sub tExtention_TextChanged(sender As System.Object, e As System.EventArgs) Handles tExtention.TextChanged

    End Sub

    ''' <summary>
    ''' The cutoff date can be edited only while the old-data option is on.
    ''' </summary>
    Private Sub ChkOld_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles ChkOld.CheckedChanged
        If ChkOld.Checked = True Then
            tDate.Enabled = True
        Else
            tDate.Enabled = False
        End If
    End Sub


    ''' <summary>
    ''' The box is only disabled, and its text is still saved by DataSave.
    ''' </summary>
    Private Sub ChkExtAll_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles ChkExtAll.CheckedChanged
        If ChkExtAll.Checked Then
            tExtention.Enabled = False
        Else
            tExtention.Enabled = True
        End If
    End Sub

End Class
