''' <summary>
''' Provides maintenance tools for a data folder of numbered patient subfolders: renumbering them to
''' 9 or 10 digits or back to plain numbers, merging one patient's data into another, wiping data,
''' rebuilding exam images, and backing up or restoring with robocopy. gr supplies the base folder,
''' the registry key and patient lookups, and Load must run before the folder tools because it sets
''' DCF. The long-running button handlers share one pattern: AllEnable(False), a cycling PB bar
''' pumped by DoEvents, errors gathered into a string and shown in FrmLog. When started with -c or
''' -h, the constructor runs the server or command-line backup and exits before the form appears.
''' </summary>
Public Class FrmMain

    ''' <summary>
    ''' Field initializers run in declaration order and before the body of New, so gr already exists
    ''' when BS reads gr.BS and when New reads gr.regkey.
    ''' </summary>
    Dim gr As New GlobalRegistry(True, True, False)
    Dim BS As BaseSettingInfo = gr.BS

    ''' <summary>
    ''' The kernel32 call writes the short (8.3) form of an existing path into the buffer and
    ''' returns its length, or 0 on failure.
    ''' </summary>
    Private Declare Auto Function GetShortPathName Lib "kernel32.dll" ( _
         ByVal lpszLongPath As String, _
         ByVal lpszShortPath As System.Text.StringBuilder, _
         ByVal cchBuffer As Integer) As Integer

    ''' <summary>
    ''' Returns the short form of path, for use in the scheduled task command. It throws when the
    ''' API reports failure, for example when the file does not exist; CmdReMake_Click does not
    ''' catch this.
    ''' </summary>
    Private Function GetShortPath(ByVal path As String) As String
        'short file path
        Dim shortPath As System.Text.StringBuilder = New System.Text.StringBuilder(1023)
        Dim result As Integer

        'get short file path
        result = GetShortPathName(path, shortPath, shortPath.Capacity)

        'if error
        If result = 0 Then
            Throw New Exception("短いファイル名の取得に失敗しました。")
        End If

        'return
        Return shortPath.ToString()
    End Function

    ''' <summary>
    ''' Saves the manual backup folder and the show-window choice every time the form closes,
    ''' including through CmdCancel, so FrmMain_Load can restore them.
    ''' </summary>
    Private Sub FrmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        gr.regkey.SetValue("BackupFolder", tB.Text, Microsoft.Win32.RegistryValueKind.String)
        ' The Boolean is written as a DWORD, and FrmMain_Load reads it back with CBool, so any
        ' nonzero value comes back as True.
        gr.regkey.SetValue("BackupShowWindow", ChkWindowOpen.Checked, Microsoft.Win32.RegistryValueKind.DWord)
    End Sub

    ''' <summary>
    ''' Loads settings from the registry and sets DCF, which ChangeFolder and CmdSyokika_Click
    ''' enumerate.
    ''' </summary>
    Private Sub FrmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' An empty base folder makes every tool meaningless, so the process ends before the form
        ' is shown.
        If gr.GetBaseFolder = "" Then
            MessageBox.Show("データフォルダにアクセスできませんでした")
            Environment.Exit(0)
        End If
        ' Creates LOG under the base folder. The backup log path and LastBackup.txt depend on it,
        ' but a creation failure is ignored here.
        If Not NFol.FolderExt(NFil.GetFullPath(gr.GetBaseFolder, "LOG")) Then
            Try
                IO.Directory.CreateDirectory(NFil.GetFullPath(gr.GetBaseFolder, "LOG"))
            Catch ex As Exception
            End Try
        End If
        ' DCF is a snapshot of the base folder taken at load. Each later GetDirectories call lists
        ' its contents again.
        DCF = New IO.DirectoryInfo(gr.GetBaseFolder)
        tB.Text = CStr(gr.regkey.GetValue("BackupFolder", ""))
        tA.Text = CStr(gr.regkey.GetValue("AutoBackupFolder", ""))
        ChkA.Checked = CBool(gr.regkey.GetValue("AutoBackupCheck", 0))
        ' The index is stored as a string. The default "-1" means no time is selected, which
        ' CmdReMake_Click rejects.
        CmbTime.SelectedIndex = CInt(gr.regkey.GetValue("AutoBackupTimeIndex", "-1"))
        ChkWindowOpen.Checked = CBool(gr.regkey.GetValue("BackupShowWindow", 1))
    End Sub

    ''' <summary>
    ''' Nothing until FrmMain_Load runs. It holds the folder whose numeric subfolders are renamed or
    ''' wiped.
    ''' </summary>
    Private DCF As IO.DirectoryInfo

    ''' <summary>
    ''' Mode 0 strips zero padding from folder names, for example "000123" becomes "123".
    ''' </summary>
    Private Sub CmdN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdN.Click
        If Not ConfirmMessage() Then Exit Sub
        ChangeFolder(0, "数値")
    End Sub

    ''' <summary>
    ''' Mode 9 pads to nine digits, for example "123" becomes "000000123".
    ''' </summary>
    Private Sub Cmd9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cmd9.Click
        If Not ConfirmMessage() Then Exit Sub
        ChangeFolder(9, "9桁")
    End Sub

    ''' <summary>
    ''' Mode 10 pads to ten digits, for example "123" becomes "0000000123".
    ''' </summary>
    Private Sub Cmd10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cmd10.Click
        If Not ConfirmMessage() Then Exit Sub
        ChangeFolder(10, "10桁")
    End Sub

    ''' <summary>
    ''' Shows two Yes/No warnings in a row and returns True only when both are answered Yes. The
    ''' first asks for all clients to be closed and the server restarted. The second lists the order
    ''' of the chart-digit setting changes around this step.
    ''' </summary>
    Private Function ConfirmMessage() As Boolean
        If MessageBox.Show("桁数変更はフォルダの移動が伴うため、ネットワーク内のすべての達人プラスを" & vbCrLf _
                           & "終了後、必ずサーバ機を再起動してから行ってください。" & vbCrLf & vbCrLf _
                           & "続行してもよろしいですか", "", MessageBoxButtons.YesNo) <> DialogResult.Yes Then Return False
        If MessageBox.Show("桁数変更は次の順番で行ってください" & vbCrLf _
                           & "１．現在の標準設定カルテ桁数設定が旧ルールになっている事を確認してください" & vbCrLf _
                           & "２．この桁数変更を行ってください" & vbCrLf _
                           & "３．標準設定カルテ桁数設定を新ルールに変更してください" & vbCrLf & vbCrLf _
                           & "続行してもよろしいですか", "", MessageBoxButtons.YesNo) <> DialogResult.Yes Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Renames every numeric patient folder under DCF to the format chosen by Mode. If a folder
    ''' with the new name already exists, the contents are merged into it. After that the KI xml
    ''' file and the numbered csv files inside are renamed. Per-folder errors are collected and
    ''' shown in FrmLog at the end; otherwise a completion message appears.
    ''' </summary>
    Private Sub ChangeFolder(ByVal Mode As Integer, ByVal Msg As String)
        Dim D As IO.DirectoryInfo
        Dim Str As String = ""
        Dim Havenotdeleted As Boolean = False
        ' Cancel ends the rename before any folder is touched or any control is disabled.
        If MessageBox.Show("すべての患者フォルダを" & Msg & "化してもよろしいですか", "", MessageBoxButtons.OKCancel) = Windows.Forms.DialogResult.Cancel Then Exit Sub
        ' Inputs stay disabled while the loop pumps messages with DoEvents, so the listed buttons
        ' cannot start a second job.
        AllEnable(False)
        PB.Value = 0
        PB.Visible = True

        For Each D In DCF.GetDirectories
            ' Only names that IsNumeric accepts are renamed. The master and log checks are
            ' case-insensitive through the lowercase conversion.
            If IsNumeric(D.Name) AndAlso Not StrConv(D.Name, VbStrConv.Lowercase) = "master" And Not StrConv(D.Name, VbStrConv.Lowercase) = "log" Then
                Dim ID As String = ""
                ' A name that CLng cannot convert throws in this outer Try. That folder is then
                ' skipped silently, without a log entry.
                Try

                    ' Mode 0 gives CLng's plain digits, and 9 or 10 gives zero-padded digits. For
                    ' example, "00042" gives "42", "000000042" and "0000000042". Any other Mode
                    ' leaves ID empty.
                    Select Case Mode
                        Case 0
                            ' The Long is converted implicitly to String, so leading zeros are
                            ' dropped.
                            ID = CLng(D.Name)
                        Case 9
                            ID = String.Format("{0:D9}", CLng(D.Name))
                        Case 10
                            ID = String.Format("{0:D10}", CLng(D.Name))
                    End Select
                    ' A folder already in the target format is left alone. This makes a second run
                    ' a no-op for folders that were already converted.
                    If D.Name = ID Then Continue For
                    Dim xmlN As String
                    Dim xmre As String
                    Try


                        ' The new folder is a sibling of the old one, directly under DCF.
                        Dim ND As String = NFil.GetFullPath(DCF.FullName, ID)
                        ' When the target exists, CopyDirectory overwrites files with the same
                        ' name and the old folder is then deleted, ignoring errors. Otherwise a
                        ' plain Move renames the folder.
                        If NFol.FolderExt(ND) Then
                            My.Computer.FileSystem.CopyDirectory(D.FullName, ND, True)
                            Try
                                IO.Directory.Delete(D.FullName, True)
                            Catch ex As Exception
                            End Try

                        Else
                            IO.Directory.Move(D.FullName, ND)
                        End If
                        ' Files are looked up inside the new folder ND, because the old folder has
                        ' already been moved or copied there.
                        xmlN = NFil.GetFullPath(ND, "KI" & gr.GetPatientNo(D.Name) & ".xml")
                        If NFil.FileExt(xmlN) Then
                            xmre = NFil.GetFullPath(ND, "KI" & ID & ".xml")
                            ' The xml is renamed only when KI<ID>.xml is absent. When both exist,
                            ' the old-named file is deleted and the existing new-named one is
                            ' kept.
                            If Not NFil.FileExt(xmre) Then
                                Try
                                    IO.File.Move(xmlN, xmre)
                                Catch ex As Exception

                                End Try

                            Else
                                If NFil.FileExt(xmlN) Then NFil.FileDelete(xmlN)
                            End If
                        End If
                        ' Handles csv suffixes 1 through 9 only. A move failure here throws into
                        ' the inner Catch and is logged.
                        For i As Integer = 1 To 9
                            Dim csvN As String = NFil.GetFullPath(ND, gr.GetPatientNo(D.Name) & "_" & i & ".csv")
                            If NFil.FileExt(csvN) Then
                                Dim csvR As String = NFil.GetFullPath(ND, ID & "_" & i & ".csv")
                                ' An existing csv under the new name wins. The old-named file is
                                ' then left in place.
                                If Not NFil.FileExt(csvR) Then IO.File.Move(csvN, csvR)
                            End If
                        Next
                    Catch ex As Exception
                        ' Each failure adds a dashed block with the folder name and exception
                        ' message to the text later shown in FrmLog.
                        Str = Str & "------------------------------------------" & vbCrLf & D.Name & "を移動できませんでした" & vbCrLf & ex.Message.ToString & vbCrLf & "------------------------------------------" & vbCrLf
                        Havenotdeleted = True

                    End Try

                Catch ex As Exception

                End Try
            End If

            ' PB shows activity, not a fraction of the work: it counts up by one per folder and
            ' wraps to 0 at 1000, so 1000 folders look the same as none.
            PB.Value = PB.Value + 1
            If PB.Value = 1000 Then PB.Value = 0
            ' Lets the form repaint and the bar move during the synchronous loop.
            System.Windows.Forms.Application.DoEvents()
        Next
        AllEnable(True)
        PB.Visible = False
        ' On any error the log window is shown and the completion message is skipped.
        If Havenotdeleted Then
            MessageBox.Show("エラーが発生していますので、ログを表示します")
            Dim F As New FrmLog
            F.Txt.Text = Str
            F.Show()
            Exit Sub
        End If

        MessageBox.Show("終了しました")
    End Sub

    ''' <summary>
    ''' Deletes every subfolder of DCF except master and log after two OK/Cancel confirmations.
    ''' Unlike ChangeFolder, non-numeric names are included.
    ''' </summary>
    Private Sub CmdSyokika_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdSyokika.Click
        Dim Str As String = ""
        Dim Havenotdeleted As Boolean = False
        If MessageBox.Show("マスターデータを残してすべてのデータを初期化してもよろしいですか", "", MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Cancel Then Exit Sub
        If MessageBox.Show("DELTA View及びactionGATEと連動使用している場合同データも削除されます。よろしいですか", "", MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Cancel Then Exit Sub
        AllEnable(False)
        PB.Value = 0
        PB.Visible = True
        Dim D As IO.DirectoryInfo
        For Each D In DCF.GetDirectories
            If Not StrConv(D.Name, VbStrConv.Lowercase) = "master" And Not StrConv(D.Name, VbStrConv.Lowercase) = "log" Then
                Try
                    ' A recursive delete. A folder that fails, for example because a file in it is
                    ' locked, is logged and the loop continues with the next folder.
                    IO.Directory.Delete(D.FullName, True)
                Catch ex As Exception
                    Str = Str & "------------------------------------------" & vbCrLf & D.Name & "を削除できませんでした" & vbCrLf & ex.Message.ToString & vbCrLf & "------------------------------------------" & vbCrLf
                    Havenotdeleted = True
                End Try
            End If
            PB.Value = PB.Value + 1
            If PB.Value = 1000 Then PB.Value = 0
            System.Windows.Forms.Application.DoEvents()
        Next
        AllEnable(True)
        PB.Visible = False
        If Havenotdeleted Then
            MessageBox.Show("エラーが発生していますので、ログを表示します")
            Dim F As New FrmLog
            F.Txt.Text = Str
            F.Show()
            Exit Sub
        End If

        MessageBox.Show("終了しました")
    End Sub

    ''' <summary>
    ''' Empties the Clinical subfolder of every folder except master and log by deleting it and
    ''' creating it again empty. Failures are collected into FrmLog the same way as in
    ''' CmdSyokika_Click.
    ''' </summary>
    Private Sub CmdKensa_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim Str As String = ""
        Dim Havenotdeleted As Boolean = False
        If MessageBox.Show("マスターデータを残してすべてのデータを初期化してもよろしいですか", "", MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Cancel Then Exit Sub
        If MessageBox.Show("DELTA View及びactionGATEと連動使用している場合同データも削除されます。よろしいですか", "", MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Cancel Then Exit Sub
        AllEnable(False)
        PB.Value = 0
        PB.Visible = True
        Dim D As IO.DirectoryInfo
        Dim ND As String
        For Each D In DCF.GetDirectories
            If Not StrConv(D.Name, VbStrConv.Lowercase) = "master" And Not StrConv(D.Name, VbStrConv.Lowercase) = "log" Then
                Try
                    ' CreateDirectory runs even when Clinical did not exist, so every processed
                    ' folder ends up with an empty Clinical folder.
                    ND = NFil.GetFullPath(D.FullName, "Clinical")
                    If NFol.FolderExt(ND) Then IO.Directory.Delete(ND, True)
                    IO.Directory.CreateDirectory(ND)


                Catch ex As Exception
                    Str = Str & "------------------------------------------" & vbCrLf & D.Name & "を削除できませんでした" & vbCrLf & ex.Message.ToString & vbCrLf & "------------------------------------------" & vbCrLf
                    Havenotdeleted = True
                End Try
            End If
            PB.Value = PB.Value + 1
            If PB.Value = 1000 Then PB.Value = 0
            System.Windows.Forms.Application.DoEvents()
        Next
        AllEnable(True)
        PB.Visible = False
        If Havenotdeleted Then
            MessageBox.Show("エラーが発生していますので、ログを表示します")
            Dim F As New FrmLog
            F.Txt.Text = Str
            F.Show()
            Exit Sub
        End If

        MessageBox.Show("終了しました")
    End Sub

    ''' <summary>
    ''' Merges the data of a wrongly registered chart number into the correct one. Both numbers must
    ''' resolve to a registered patient (non-empty KanjyaMei), and their GetPatientNo values must
    ''' differ. Only then does the final OK/Cancel confirmation appear.
    ''' </summary>
    Private Sub CmdKT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdKT.Click
        '統合処理
        If MessageBox.Show("DELTA View連動 actionGATE連動の場合はこの機能を使用しないでください" & vbCrLf & _
                           "続行してもよろしいですか", "", MessageBoxButtons.OKCancel) = Windows.Forms.DialogResult.Cancel Then Exit Sub

        Dim xKanjyaBef As String = ""
        Dim xKanjyaAft As String
        Dim InfoBef As KanjyaItem
        Dim InfoAft As KanjyaItem

        xKanjyaBef = InputBox("間違えて登録したカルテ番号を入力してください", "間違えたカルテ番号")
        ' An empty string comes back both when the box is left blank and when it is cancelled, so
        ' both cases stop here.
        If xKanjyaBef = "" Then
            MessageBox.Show("カルテ番号が入力されませんでした" & vbCrLf & "やり直してください")
            Exit Sub
        End If
        InfoBef = gr.GetKanjya(xKanjyaBef, True)
        If InfoBef.KanjyaMei = "" Then
            MessageBox.Show("この患者は登録されていません" & vbCrLf & "やり直してください")
            Exit Sub
        End If
        xKanjyaAft = ""
        xKanjyaAft = InputBox("正しいカルテ番号を入力してください", "正しいカルテ番号")
        If xKanjyaAft = "" Then
            MessageBox.Show("カルテ番号が入力されませんでした" & vbCrLf & "やり直してください")
            Exit Sub
        End If
        InfoAft = gr.GetKanjya(xKanjyaAft, True)
        If InfoAft.KanjyaMei = "" Then
            MessageBox.Show("この患者は登録されていません" & vbCrLf & "やり直してください")
            Exit Sub
        End If
        ' Compares the normalized numbers from GetPatientNo rather than the raw input, so two
        ' spellings of the same number are rejected.
        If gr.GetPatientNo(xKanjyaBef) = gr.GetPatientNo(xKanjyaAft) Then
            MessageBox.Show("同じカルテ番号同士で統合は出来ません")
            Exit Sub
        End If

        Dim Build As New System.Text.StringBuilder
        Build.Append(gr.GetPatientNo(xKanjyaBef))
        Build.Append(" ")
        Build.Append(InfoBef.KanjyaMei)
        Build.Append("のデータを")
        Build.Append(gr.GetPatientNo(xKanjyaAft))
        Build.Append(" ")
        Build.Append(InfoAft.KanjyaMei)
        Build.Append("へ統合します。よろしいですか")

        If MessageBox.Show(Build.ToString, "", MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Cancel Then Exit Sub

        Try
            ' Same-named files in the correct patient's folder are overwritten. Any copy or delete
            ' error is swallowed, so the loop below still runs.
            My.Computer.FileSystem.CopyDirectory(gr.GetPatientFolder(xKanjyaBef), gr.GetPatientFolder(xKanjyaAft), True)
            IO.Directory.Delete(gr.GetPatientFolder(xKanjyaBef), True)
        Catch ex As Exception
        End Try
        ' Removes, from the merged folder, the csv files named with the old number (suffixes 0 to
        ' 9) and its KI xml. The xml check repeats on each pass; after the first deletion FileExt
        ' finds nothing.
        For I As Integer = 0 To 9
            Dim CSV As String = NFil.GetFullPath(gr.GetPatientFolder(xKanjyaAft), gr.GetPatientNo(xKanjyaBef) & "_" & I & ".csv")
            If NFil.FileExt(CSV) Then NFil.FileDelete(CSV)
            Dim XML As String = NFil.GetFullPath(gr.GetPatientFolder(xKanjyaAft), "KI" & gr.GetPatientNo(xKanjyaBef) & ".xml")
            If NFil.FileExt(XML) Then NFil.FileDelete(XML)
        Next

    End Sub

    ''' <summary>
    ''' Only chooses the manual backup target. FrmMain_FormClosing saves it.
    ''' </summary>
    Private Sub CmdFB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdFB.Click
        If FSB.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            tB.Text = FSB.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' A folder counts as a restore source only when it contains Iin.xml; otherwise tR is left
    ''' unchanged.
    ''' </summary>
    Private Sub CmdFR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdFR.Click
        If FSB.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            If Not NFil.FileExt(FSB.SelectedPath, "Iin.xml") Then MessageBox.Show("DCFフォルダではありません") : Exit Sub
            tR.Text = FSB.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' The auto-backup target is always a DCFBackup subfolder of the chosen folder. The auto-backup
    ''' mirrors into it, so an existing folder must be confirmed as a dedicated backup folder.
    ''' </summary>
    Private Sub CmdFAB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdFAB.Click
        If FSB.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            tA.Text = IO.Path.Combine(FSB.SelectedPath, "DCFBackup")
            If NFol.FolderExt(tA.Text) Then
                If MessageBox.Show("既にフォルダが存在します。" & vbCrLf & "このフォルダは達人プラスバックアップ専用フォルダですか", "確認", _
                                   MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                    tA.Text = ""
                    Exit Sub
                End If
            Else
                Try
                    ' Creation errors are ignored here. CmdReMake_Click checks again that the
                    ' folder exists before it registers the task.
                    IO.Directory.CreateDirectory(tA.Text)
                Catch ex As Exception

                End Try
            End If

        End If
    End Sub

    ''' <summary>
    ''' Registers or replaces a daily scheduled task that runs AutoBackUp.exe, by calling
    ''' schtasks.exe from the system folder. The registry settings are saved only after schtasks
    ''' returns exit code 0. When the checkbox is cleared, only the AutoBackupCheck registry flag is
    ''' reset.
    ''' </summary>
    Private Sub CmdReMake_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdReMake.Click
        Dim Syst As String = Environment.GetFolderPath(Environment.SpecialFolder.[System])
        Dim Str As String = NFil.GetFullPath(Syst, "schtasks.exe")
        If ChkA.Checked Then
            If NFil.FileExt(Str) Then
                ' Each failed check shows an error and exits before schtasks is started.
                If tA.Text = "" Then MessageBox.Show("自動バックアップ先を選択してください", "", MessageBoxButtons.OK, MessageBoxIcon.Error) : Exit Sub
                If Not NFol.FolderExt(tA.Text) Then MessageBox.Show("自動バックアップ先のフォルダが確認できません", "", MessageBoxButtons.OK, MessageBoxIcon.Error) : Exit Sub
                If CmbTime.SelectedIndex = -1 Then MessageBox.Show("自動バックアップ先の開始時間を選択してください", "", MessageBoxButtons.OK, MessageBoxIcon.Error) : Exit Sub
                If MessageBox.Show("自動バックアップ先は、DCFフォルダと同期されるため既存のファイルはすべて削除されます。" & vbCrLf & tA.Text & "でよろしいですか", "確認", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.No Then Exit Sub

                Dim p As New System.Diagnostics.Process()
                p.StartInfo.FileName = Str
                ' UseShellExecute must be False for the output to be redirected, so schtasks'
                ' messages can be shown on failure.
                p.StartInfo.UseShellExecute = False
                ' 標準出力をリダイレクトする 
                p.StartInfo.RedirectStandardOutput = True
                p.StartInfo.RedirectStandardInput = False
                p.StartInfo.CreateNoWindow = True

                Dim sb As New Text.StringBuilder
                Dim AutoEXE As String = NFil.GetFullPath(gr.GetApplicationFolder, "AutoBackUp.exe")
                ' Converts to the short path form. It throws if AutoBackUp.exe is missing from the
                ' application folder.
                AutoEXE = GetShortPath(AutoEXE)
                ' /F replaces an existing task of the same name without asking, and /RL HIGHEST
                ' runs it with the highest privileges available.
                sb.Append("/create /TN DCFAutoBackUp ")
                sb.Append(" /SC DAILY")
                sb.Append(" /TR """ & AutoEXE & """")
                ' The selected combo item is parsed as a time and reformatted. For example, an
                ' item of "7:05" gives "07:05".
                sb.Append(" /ST " & CDate(CmbTime.SelectedItem).ToString("HH:mm"))
                sb.Append(" /SD " & Today.ToString("yyyy/MM/dd"))
                sb.Append(" /F ")
                sb.Append(" /RL HIGHEST ")
                p.StartInfo.Arguments = sb.ToString
                p.Start()
                ' Reading all of the output before WaitForExit keeps the child from blocking on a
                ' full pipe buffer.
                Dim outStr As String = p.StandardOutput.ReadToEnd()

                p.WaitForExit()
                Dim rtn As Integer = p.ExitCode
                p.Close()
                p.Dispose()
                ' Any positive exit code counts as failure, and the captured output is added to
                ' the message.
                If rtn > 0 Then
                    MessageBox.Show("バックアップタスクの登録に失敗しました。" & vbCrLf & "何度も失敗する場合はサポートセンターへお問い合わせください" & vbCrLf & "-----------------------------------------" & outStr, "")
                    Exit Sub
                End If
                MessageBox.Show("タスクスケジューラを起動します。確認してください（スケジュール名：DCFAutoBackUp）")
                gr.regkey.SetValue("AutoBackupFolder", tA.Text, Microsoft.Win32.RegistryValueKind.String)
                gr.regkey.SetValue("AutoBackupCheck", ChkA.Checked, Microsoft.Win32.RegistryValueKind.DWord)
                ' The index is stored as a string and read back with CInt in FrmMain_Load; -1
                ' means no time was chosen. Mono's registry takes only a String for that kind.
                gr.regkey.SetValue("AutoBackupTimeIndex", CStr(CmbTime.SelectedIndex), Microsoft.Win32.RegistryValueKind.String)

                Try
                    ' Opens the Task Scheduler console so the new task can be checked. A failure
                    ' to launch it is ignored.
                    System.Diagnostics.Process.Start("Taskschd.msc")
                Catch ex As Exception
                End Try
            Else
                ' Without schtasks.exe, automatic backup is switched off in the registry.
                MessageBox.Show("タスクスケジューラを確認できません")
                gr.regkey.SetValue("AutoBackupCheck", 0, Microsoft.Win32.RegistryValueKind.DWord)
                Exit Sub
            End If

        Else
            ' The task already registered is not removed here; only the flag is cleared.
            gr.regkey.SetValue("AutoBackupCheck", 0, Microsoft.Win32.RegistryValueKind.DWord)
            MessageBox.Show("自動バックアップを停止しました。")
        End If
    End Sub

    ''' <summary>
    ''' Enables or disables the inputs and action buttons listed here, around long operations.
    ''' CmdCancel, CmdClinicalPIC and CmdCPDelete are not included.
    ''' </summary>
    Private Sub AllEnable(ByVal Bool As Boolean)
        tA.Enabled = Bool
        tB.Enabled = Bool
        tR.Enabled = Bool
        ChkA.Enabled = Bool
        CmdBackup.Enabled = Bool
        CmdRestore.Enabled = Bool
        CmbTime.Enabled = Bool
        CmdReMake.Enabled = Bool
        CmdKT.Enabled = Bool
        Cmd9.Enabled = Bool
        Cmd10.Enabled = Bool
        CmdSyokika.Enabled = Bool
        CmdN.Enabled = Bool

    End Sub

    ''' <summary>
    ''' Mirrors the base folder into a dated subfolder of tB with robocopy, after checking that tB
    ''' exists and is writable. Success means an exit code of 0 or 1, and then today's date is
    ''' written to LOG\LastBackup.txt; otherwise the robocopy log is opened.
    ''' </summary>
    Private Sub CmdBackup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdBackup.Click
        If tB.Text = "" Then MessageBox.Show("バックアップフォルダを指定してください", "", MessageBoxButtons.OK, MessageBoxIcon.Error) : Exit Sub
        If Not NFol.FolderExt(tB.Text) Then MessageBox.Show("バックアップフォルダが正しくありません", "", MessageBoxButtons.OK, MessageBoxIcon.Error) : Exit Sub
        If Not NFol.CheckFolderWrite(tB.Text) Then MessageBox.Show("バックアップフォルダに書き込み権限がありません", "", MessageBoxButtons.OK, MessageBoxIcon.Error) : Exit Sub

        ' The target is tB plus "DCF" and the eight-digit yyyyMMdd date, so runs on the same day
        ' mirror into the same folder.
        Dim Copyto As String = IO.Path.Combine(tB.Text, "DCF" & Today.ToString("yyyyMMdd"))
        Try
            ' The folder is created before the confirmation, so answering No leaves an empty dated
            ' folder behind.
            IO.Directory.CreateDirectory(Copyto)
        Catch ex As Exception

        End Try
        If MessageBox.Show("バックアップ先は、DCFフォルダと同期されるため既存のファイルはすべて削除されます。" & vbCrLf & Copyto & "でよろしいですか", "確認", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.No Then Exit Sub
        Dim Syst As String = Environment.GetFolderPath(Environment.SpecialFolder.[System])
        Dim Str As String = NFil.GetFullPath(Syst, "robocopy.exe")
        Dim BupProc As New Diagnostics.Process()
        BupProc.StartInfo.FileName = Str
        '入力をリダイレクトするかどうか(重要)

        BupProc.StartInfo.RedirectStandardInput = False
        ' A hidden robocopy needs UseShellExecute False for CreateNoWindow to take effect. A
        ' visible one is launched through the shell.
        If Not ChkWindowOpen.Checked Then
            BupProc.StartInfo.UseShellExecute = False
            BupProc.StartInfo.CreateNoWindow = True
        Else
            BupProc.StartInfo.UseShellExecute = True
        End If
        Dim sb As New Text.StringBuilder
        Dim From As String = gr.GetBaseFolder
        ' A trailing backslash before the closing quote would escape the quote when robocopy
        ' parses its command line, so it is removed.
        If Microsoft.VisualBasic.Right(From, 1) = "\" Then From = From.Substring(0, From.Length - 1)
        ' A daily log under LOG\DCFBackupLog. A second run on the same day overwrites it, because
        ' /LOG: replaces the file.
        Dim LogF As String = NFil.GetFullPath(From, "LOG\DCFBackupLog\" & Today.ToString("yyyyMMdd") & ".txt")
        If Not NFol.FolderExt(IO.Path.GetDirectoryName(LogF)) Then
            Try
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(LogF))
            Catch ex As Exception

            End Try
        End If
        sb.Append(" """ & From & """")
        sb.Append(" """ & Copyto & """")
        ' /MIR deletes files in the target that are not in the source, which is why the
        ' confirmation warns about deletion. /FFT allows two-second timestamp differences, and
        ' /R:0 skips locked files instead of retrying.
        sb.Append(" /MIR /FFT /TEE " & " /E /FP /NS /NP /TS /R:0 /NFL /LOG:""" & LogF & """")
        '起動時の引数(コマンドラインオプション)
        BupProc.StartInfo.Arguments = sb.ToString
        AllEnable(False)
        PB.Value = 0
        PB.Visible = True

        ' HasExited is polled every 10 ms with DoEvents, which keeps the form responsive and the
        ' bar moving without a background thread.
        BupProc.Start()
        '子プロセスが終了するまで待機する
        Do Until BupProc.HasExited
            PB.Value = PB.Value + 1
            If PB.Value = 1000 Then PB.Value = 0
            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(10)
        Loop

        Dim rtn As Integer = BupProc.ExitCode
        BupProc.Close()
        BupProc.Dispose()
        AllEnable(True)
        PB.Visible = False
        ' Robocopy returns 0 when nothing was copied and 1 when files were copied. Values of 2 and
        ' up are treated as errors here.
        If rtn < 2 Then
            MessageBox.Show("正常に終了しました")
            ' Overwrites the file with today's date as yyyy/MM/dd. LOG must exist, or the
            ' StreamWriter throws.
            Using FLB As New IO.StreamWriter(NFil.GetFullPath(gr.GetBaseFolder, "LOG\LastBackup.txt"), False)
                With FLB
                    .WriteLine(Today.ToString("yyyy/MM/dd"))
                    .Flush()
                    .Close()
                End With
            End Using
        Else
            MessageBox.Show("エラーが発生しました。ログファイルを表示します。")
            Try
                ' Opens the log with the default program for .txt files. A failure to launch is
                ' ignored.
                Process.Start(LogF)
            Catch ex As Exception

            End Try
        End If
    End Sub


    ''' <summary>
    ''' Mirrors the backup folder in tR onto the base folder with robocopy after two warnings,
    ''' replacing all current data. It uses the same polling, switches and window choice as
    ''' CmdBackup_Click.
    ''' </summary>
    Private Sub CmdRestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdRestore.Click
        If tR.Text = "" Then MessageBox.Show("バックアップデータフォルダを指定してください", "", MessageBoxButtons.OK, MessageBoxIcon.Error) : Exit Sub
        If Not NFol.FolderExt(tR.Text) Then MessageBox.Show("バックアップデータフォルダが正しくありません", "", MessageBoxButtons.OK, MessageBoxIcon.Error) : Exit Sub
        If MessageBox.Show("データ復元はフォルダの移動が伴うため、ネットワーク内の" & vbCrLf & _
                            "すべての達人プラスを終了後、必ずサーバ機を再起動してから行ってください。" & vbCrLf & vbCrLf & _
                            "続行してもよろしいですか", "", MessageBoxButtons.YesNo) = _
                            Windows.Forms.DialogResult.No Then Exit Sub

        If MessageBox.Show("データ復元を開始します。よろしいですか" & vbCrLf & "* この処理は止められません" & vbCrLf & "* 現在のデータはすべて失われます", "Confirm", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.No Then Exit Sub
        Dim Havenotdeleted As Boolean = False

        AllEnable(False)
        PB.Value = 0
        PB.Visible = True
        Dim Syst As String = Environment.GetFolderPath(Environment.SpecialFolder.[System])
        Dim Str As String = NFil.GetFullPath(Syst, "robocopy.exe")
        Dim BupProc As New Diagnostics.Process()
        ' The log is written under My Documents during the run. /MIR with the base folder as
        ' target would remove files there that are absent from the backup.
        Dim LogV As String = NFil.GetFullPath(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "DCFRestoreLog" & Today.ToString("yyyyMMdd") & ".txt")
        ' Clears any log left from an earlier restore on the same day before robocopy writes a new
        ' one.
        NFil.FileDelete(LogV)
        Dim LogF As String = NFil.GetFullPath(gr.GetBaseFolder, "LOG\DCFRestoreLog" & Today.ToString("yyyyMMdd") & ".txt")
        BupProc.StartInfo.FileName = Str
        '入力をリダイレクトするかどうか(重要)

        BupProc.StartInfo.RedirectStandardInput = False
        If Not ChkWindowOpen.Checked Then
            BupProc.StartInfo.UseShellExecute = False
            BupProc.StartInfo.CreateNoWindow = True
        Else
            BupProc.StartInfo.UseShellExecute = True
        End If
        Dim sb As New Text.StringBuilder
        Dim From As String = gr.GetBaseFolder
        If Microsoft.VisualBasic.Right(From, 1) = "\" Then From = From.Substring(0, From.Length - 1)
        ' Trims the trailing backslash in tR.Text itself, so the change is also visible in the
        ' textbox.
        If Microsoft.VisualBasic.Right(tR.Text, 1) = "\" Then tR.Text = tR.Text.Substring(0, tR.Text.Length - 1)
        ' Source and target are the reverse of the backup: first the backup folder, then the base
        ' folder.
        sb.Append(" """ & tR.Text & """")
        sb.Append(" """ & From & """")
        sb.Append(" /MIR /FFT /TEE " & " /E /FP /NS /NP /TS /R:0 /NFL /LOG:""" & LogV & """")
        '起動時の引数(コマンドラインオプション)
        BupProc.StartInfo.Arguments = sb.ToString
        BupProc.Start()
        Do Until BupProc.HasExited
            PB.Value = PB.Value + 1
            If PB.Value = 1000 Then PB.Value = 0
            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(10)
        Loop

        Dim rtn As Integer = BupProc.ExitCode
        BupProc.Close()
        BupProc.Dispose()
        AllEnable(True)
        PB.Visible = False
        ' After success the log is moved into the restored base folder's LOG; File.Move throws if
        ' that name already exists. On failure the log stays in My Documents and is opened.
        If rtn <= 1 Then
            MessageBox.Show("正常に終了しました")
            IO.File.Move(LogV, LogF)
        Else
            MessageBox.Show("エラーが発生しました。ログファイルを表示します。" & vbCrLf & "ログファイル名：" & LogV)
            Try
                Process.Start(LogV)
            Catch ex As Exception

            End Try
        End If

    End Sub


#Region "Command Line Backup"

    ''' <summary>
    ''' Parses the command line before the form is shown. With -c the server auto-backup setup runs,
    ''' and with -h a backup runs through CommandBackup. Either way the process exits, so the form
    ''' appears only when neither switch is given.
    ''' </summary>
    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。

        'コマンドライン解析
        Dim cmds() As String = System.Environment.GetCommandLineArgs()
        Dim I As Integer
        Dim S As String
        Dim OsoAuto As Boolean = False
        Dim Target As String = ""
        Dim AutoBackupFile As Boolean = False
        ' Switches are matched in lowercase and may use "-" or "/". Unknown arguments are ignored.
        If cmds.Length > 1 Then
            For I = 1 To cmds.Length - 1
                S = StrConv(cmds(I), VbStrConv.Lowercase)
                Select Case S
                    Case "-h", "/h"
                        OsoAuto = True
                    Case "-d", "/d" ' バックアップ先のPATHを示す。、
                        ' The argument after -d gets "DCF" appended to form the backup target. If
                        ' -d is the last argument, Target stays empty.
                        If cmds.Length > I + 1 Then
                            Target = NFil.GetFullPath(cmds(I + 1), "DCF")

                        End If
                    Case "-c", "/c" ' サーバの自動バックアップ処理
                        AutoBackupFile = True
                End Select
            Next I

        End If


        ' Checked before -h, so when both are given only this branch runs and then the process
        ' exits.
        If AutoBackupFile Then
            Dim CommonFolder As String = ""

            ' CommonFolder from the machine-wide key locates HN.ini, which is updated below.
            Using regkey As Microsoft.Win32.RegistryKey = _
                Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Cyvinex\Common")
                CommonFolder = CStr(regkey.GetValue("CommonFolder"))
            End Using
            ' An empty NorretraBackUpDrive, or a drive folder that exists after the create
            ' attempt, leads to LNG_DATA = "0" in HN.ini. A missing folder opens FrmRetry instead.
            Dim SU As String = CStr(gr.regkey.GetValue("NorretraBackUpDrive", ""))
            If SU = "" Then

                With New NIni(NFil.GetFullPath(CommonFolder, "HN.ini"))
                    .SetIniString("DATA", "LNG_DATA", "0")
                    .Close()
                End With
            Else
                Try
                    IO.Directory.CreateDirectory(SU)
                Catch ex As Exception
                End Try

                If Not NFol.FolderExt(SU) Then
                    Dim F As New FrmRetry
                    F.BackupFolder = SU
                    F.CommonFolder = CommonFolder
                    F.ShowDialog()
                Else
                    With New NIni(NFil.GetFullPath(CommonFolder, "HN.ini"))
                        .SetIniString("DATA", "LNG_DATA", "0")
                        .Close()
                    End With
                End If
            End If
            ' Ends the process here, so -h is ignored in this run and the form never appears.
            Environment.Exit(0)

        End If

        '自動バックアップの処理
        If OsoAuto Then
            ' A non-empty NorretraBackUpDrive registry value takes priority over -d. With neither
            ' one, the process exits without backing up.
            Dim target2 As String = CStr(gr.regkey.GetValue("NorretraBackUpDrive", ""))
            If target2 <> "" Then Target = target2
            If Target = "" Then Environment.Exit(0)
            CommandBackup(Target)
            Environment.Exit(0)
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the base folder to Target with the same robocopy switches and log path as
    ''' CmdBackup_Click. It returns False for an empty, uncreatable or unwritable target, or for a
    ''' robocopy exit code of 2 or more. It returns True after writing LastBackup.txt.
    ''' </summary>
    Private Function CommandBackup(ByVal Target As String) As Boolean
        Dim LogF As String
        If Target = "" Then Return False
        ' A missing target is created, and the existence check is repeated afterwards, so a failed
        ' creation ends up as False instead of an exception.
        If Not IO.Directory.Exists(Target) Then
            Try
                IO.Directory.CreateDirectory(Target)
            Catch ex As Exception
            End Try
        End If
        If Not IO.Directory.Exists(Target) Then Return False
        If Not NFol.CheckFolderWrite(Target) Then Return False
        Dim Syst As String = Environment.GetFolderPath(Environment.SpecialFolder.[System])
        Dim Ef As String = NFil.GetFullPath(Syst, "robocopy.exe")
        Dim BupProc As New Diagnostics.Process()

        BupProc.StartInfo.FileName = Ef
        '入力をリダイレクトするかどうか(重要)
        BupProc.StartInfo.RedirectStandardInput = False

        ' Shell execute is always used here, so robocopy's window is visible during the
        ' command-line backup.
        BupProc.StartInfo.UseShellExecute = True

        Dim sb As New Text.StringBuilder
        Dim From As String = gr.GetBaseFolder
        If Microsoft.VisualBasic.Right(From, 1) = "\" Then From = From.Substring(0, From.Length - 1)
        If Microsoft.VisualBasic.Right(Target, 1) = "\" Then Target = Target.Substring(0, Target.Length - 1)
        LogF = NFil.GetFullPath(From, "LOG\DCFBackupLog\" & Today.ToString("yyyyMMdd") & ".txt")
        If Not NFol.FolderExt(IO.Path.GetDirectoryName(LogF)) Then
            Try
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(LogF))
            Catch ex As Exception

            End Try
        End If
        sb.Append(" """ & From & """")
        sb.Append(" """ & Target & """")
        sb.Append(" /MIR /FFT /TEE " & " /E /FP /NS /NP /TS /R:0 /NFL /LOG:""" & LogF & """")
        BupProc.StartInfo.Arguments = sb.ToString

        BupProc.Start()

        ' Polling every 100 ms without DoEvents is enough because the form has not been shown
        ' while the constructor runs.
        Do Until BupProc.HasExited
            System.Threading.Thread.Sleep(100)
        Loop

        Dim rtn As Integer = BupProc.ExitCode
        BupProc.Close()
        BupProc.Dispose()
        ' Resets the UI state left by CmdBackup_Click's pattern. The form has not been shown at
        ' this point.
        AllEnable(True)
        PB.Visible = False
        If rtn <= 1 Then

            ' The same LOG\LastBackup.txt as the manual backup writes, which DE reads.
            Using FLB As New IO.StreamWriter(NFil.GetFullPath(gr.GetBaseFolder, "LOG\LastBackup.txt"), False)
                With FLB
                    .WriteLine(Today.ToString("yyyy/MM/dd"))
                    .Flush()
                    .Close()
                End With
            End Using

            Return True
        End If
        Return False
    End Function

#End Region


#Region "検査画像復元"

    ''' <summary>
    ''' Regenerates the images for the files in each numeric patient folder's Clinical subfolder. It
    ''' runs the tool that matches a keyword in the file name, passing the chart number, a
    ''' yyyy/MM/dd date taken from fixed positions in the name, and /a. Non-zero exit codes and
    ''' exceptions are collected, and the log is shown in FrmLog.
    ''' </summary>
    Private Sub CmdClinicalPIC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdClinicalPIC.Click
        Dim S As String
        Dim T As String
        Dim U As String
        Dim V As String
        Dim W As String
        Dim X As String

        Dim Y As String
        Dim Z As String
        Dim ZX As String
        Dim ZZ As String
        Dim A As String
        Dim B As String

        Dim F As FrmLog

        If gr.GetBaseFolder = "" Then MessageBox.Show("DCFフォルダにアクセスできません") : Exit Sub
        MessageBox.Show("画像作成中に画面がちらつくことがあります。", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
        PB.Value = 0
        PB.Visible = True
        System.Windows.Forms.Application.DoEvents()
        Dim DI As New IO.DirectoryInfo(gr.GetBaseFolder)
        Dim retu As Boolean = False
        Dim R As String = ""

        For Each D As IO.DirectoryInfo In DI.GetDirectories
            ' Non-numeric folders such as master and LOG are skipped.
            If Not IsNumeric(D.Name) Then Continue For

            Dim C As New IO.DirectoryInfo(NFil.GetFullPath(D.FullName, "Clinical"))
            If C.Exists Then
                For Each Fi As IO.FileInfo In C.GetFiles

                    Try

                        ' The first keyword contained in the name wins, and Contains is
                        ' case-sensitive. Any name that contains "RC" is therefore handled by
                        ' RC.exe even if it also holds a later keyword.
                        If Fi.Name.Contains("PLAQUE") Then

                            Dim psi As New System.Diagnostics.ProcessStartInfo()

                            S = D.Name
                            ' After the six-character prefix, characters 6 to 9 are the year, 10
                            ' and 11 the month, and 12 and 13 the day. A name too short for these
                            ' offsets throws, and the error is logged.
                            T = (Fi.Name.Substring(6, 4) & "/" & Fi.Name.Substring(10, 2) & "/" & Fi.Name.Substring(12, 2))
                            psi.FileName = NFil.GetFullPath(gr.GetApplicationFolder, "Plaque.exe")
                            psi.Arguments = "/c """ & S & """ /d """ & T & """ /a"
                            psi.CreateNoWindow = True
                            psi.WindowStyle = ProcessWindowStyle.Hidden


                            Dim p As Process = System.Diagnostics.Process.Start(psi)
                            ' Waits at most 10 seconds. If the tool is still running, reading
                            ' ExitCode throws, and the Catch below logs it.
                            p.WaitForExit(10000)
                            If p.ExitCode <> 0 Then
                                retu = True
                                R = R & "失敗：カルテ番号 " & S & " 日付：" & T & "ファイル名：" & Fi.FullName & vbCrLf
                            End If

                        ElseIf Fi.Name.Contains("KOKU") Then

                            Dim psi As New System.Diagnostics.ProcessStartInfo()

                            U = D.Name
                            V = (Fi.Name.Substring(4, 4) & "/" & Fi.Name.Substring(8, 2) & "/" & Fi.Name.Substring(10, 2))
                            psi.FileName = NFil.GetFullPath(gr.GetApplicationFolder, "KokuJyoho.exe")
                            psi.Arguments = "/c """ & U & """ /d """ & V & """ /a"
                            psi.CreateNoWindow = True
                            psi.WindowStyle = ProcessWindowStyle.Hidden


                            Dim p As Process = System.Diagnostics.Process.Start(psi)
                            p.WaitForExit(10000)
                            If p.ExitCode <> 0 Then
                                retu = True
                                R = R & "失敗：カルテ番号 " & U & " 日付：" & V & "ファイル名：" & Fi.FullName & vbCrLf
                            End If

                        ElseIf Fi.Name.Contains("POCKET") Then
                            Dim psi As New System.Diagnostics.ProcessStartInfo()

                            W = D.Name
                            X = (Fi.Name.Substring(6, 4) & "/" & Fi.Name.Substring(10, 2) & "/" & Fi.Name.Substring(12, 2))
                            psi.FileName = NFil.GetFullPath(gr.GetApplicationFolder, "Pocket.exe")
                            psi.Arguments = "/c """ & W & """ /d """ & X & """ /a"
                            psi.CreateNoWindow = True
                            psi.WindowStyle = ProcessWindowStyle.Hidden


                            Dim p As Process = System.Diagnostics.Process.Start(psi)
                            p.WaitForExit(10000)
                            If p.ExitCode <> 0 Then
                                retu = True
                                R = R & "失敗：カルテ番号 " & W & " 日付：" & X & "ファイル名：" & Fi.FullName & vbCrLf
                            End If
                        ElseIf Fi.Name.Contains("RC") Then
                            Dim psi As New System.Diagnostics.ProcessStartInfo()

                            Y = D.Name
                            Z = (Fi.Name.Substring(2, 4) & "/" & Fi.Name.Substring(6, 2) & "/" & Fi.Name.Substring(8, 2))
                            psi.FileName = NFil.GetFullPath(gr.GetApplicationFolder, "RC.exe")
                            psi.Arguments = "/c """ & Y & """ /d """ & Z & """ /a"
                            psi.CreateNoWindow = True
                            psi.WindowStyle = ProcessWindowStyle.Hidden


                            Dim p As Process = System.Diagnostics.Process.Start(psi)
                            p.WaitForExit(10000)
                            If p.ExitCode <> 0 Then
                                retu = True
                                R = R & "失敗：カルテ番号 " & Y & " 日付：" & Z & "ファイル名：" & Fi.FullName & vbCrLf
                            End If
                        ElseIf Fi.Name.Contains("DIAG") Then
                            Dim psi As New System.Diagnostics.ProcessStartInfo()

                            ZX = D.Name
                            ZZ = (Fi.Name.Substring(4, 4) & "/" & Fi.Name.Substring(8, 2) & "/" & Fi.Name.Substring(10, 2))
                            psi.FileName = NFil.GetFullPath(gr.GetApplicationFolder, "Diagnodent.exe")
                            psi.Arguments = "/c """ & ZX & """ /d """ & ZZ & """ /a"
                            psi.CreateNoWindow = True
                            psi.WindowStyle = ProcessWindowStyle.Hidden


                            Dim p As Process = System.Diagnostics.Process.Start(psi)
                            p.WaitForExit(10000)
                            If p.ExitCode <> 0 Then
                                retu = True
                                R = R & "失敗：カルテ番号 " & ZX & " 日付：" & ZZ & "ファイル名：" & Fi.FullName & vbCrLf
                            End If
                        ElseIf Fi.Name.Contains("EURO") Then
                            Dim psi As New System.Diagnostics.ProcessStartInfo()
                            A = D.Name
                            B = (Fi.Name.Substring(4, 4) & "/" & Fi.Name.Substring(8, 2) & "/" & Fi.Name.Substring(10, 2))
                            psi.FileName = NFil.GetFullPath(gr.GetApplicationFolder, "EuroPerio.exe")
                            psi.Arguments = "/c """ & A & """ /d """ & B & """ /a"
                            psi.CreateNoWindow = True
                            psi.WindowStyle = ProcessWindowStyle.Hidden


                            Dim p As Process = System.Diagnostics.Process.Start(psi)
                            p.WaitForExit(10000)
                            If p.ExitCode <> 0 Then
                                retu = True
                                R = R & "失敗：カルテ番号 " & A & " 日付：" & B & "ファイル名：" & Fi.FullName & vbCrLf
                            End If
                        ElseIf Fi.Name.Contains("QUOTATION") Then
                            Dim psi As New System.Diagnostics.ProcessStartInfo()
                            Dim QC As String
                            Dim D2 As String
                            QC = D.Name
                            ' After a nine-character prefix, characters 9 to 12 are the year, 13
                            ' and 14 the month, and 15 and 16 the day.
                            D2 = (Fi.Name.Substring(9, 4) & "/" & Fi.Name.Substring(13, 2) & "/" & Fi.Name.Substring(15, 2))
                            ' Takes the text from position 17 up to, but not including, the last
                            ' four characters. For example, a 25-character name gives
                            ' Substring(17, 4). The result is passed with /i.
                            Y = Fi.Name.Substring(17, Fi.Name.Length - 21)
                            psi.FileName = NFil.GetFullPath(gr.GetApplicationFolder, "Quotation.exe")
                            psi.Arguments = "/c """ & QC & """ /d """ & D2 & """ /a /i " & Y
                            psi.CreateNoWindow = True
                            psi.WindowStyle = ProcessWindowStyle.Hidden


                            Dim p As Process = System.Diagnostics.Process.Start(psi)
                            p.WaitForExit(10000)
                            If p.ExitCode <> 0 Then
                                retu = True
                                R = R & "失敗：カルテ番号 " & QC & " 日付：" & D2 & "ファイル名：" & Fi.FullName & vbCrLf
                            End If
                        End If

                    Catch ex As Exception
                        ' Substring, launch and ExitCode errors are logged by message only, and
                        ' processing continues with the next file.
                        retu = True
                        R = R & ex.Message.ToString & vbCrLf
                    End Try
                    ' The bar advances once per file examined, whatever its keyword, and wraps at
                    ' 1000.
                    PB.Value = PB.Value + 1
                    If PB.Value = 1000 Then PB.Value = 0
                    System.Windows.Forms.Application.DoEvents()
                Next
            End If

        Next
        ' The log window appears if any file failed; otherwise a completion message is shown.
        If retu Then
            MessageBox.Show("エラーが発生していますので、ログを表示します")
            F = New FrmLog
            F.Txt.Text = R
            F.Show()
        Else
            MessageBox.Show("終了しました")
        End If
        PB.Visible = False


    End Sub

#End Region

    ''' <summary>
    ''' Closing fires FrmMain_FormClosing, which saves the backup folder and window settings.
    ''' </summary>
    Private Sub CmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdCancel.Click
        Close()
    End Sub

    Dim time As String = ""

    ''' <summary>
    ''' Deletes the CP subfolder with all its contents from every numeric patient folder under the
    ''' base folder.
    ''' </summary>
    Private Sub CmdCPDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdCPDelete.Click
        If gr.GetBaseFolder = "" Then MessageBox.Show("DCFフォルダにアクセスできません") : Exit Sub
        PB.Value = 0
        PB.Visible = True
        System.Windows.Forms.Application.DoEvents()
        Dim DI As New IO.DirectoryInfo(gr.GetBaseFolder)
        Dim retu As Boolean = False
        Dim Rerror As String = ""

        For Each D As IO.DirectoryInfo In DI.GetDirectories
            If Not IsNumeric(D.Name) Then Continue For
            Dim C As New IO.DirectoryInfo(NFil.GetFullPath(D.FullName, "CP"))
            If C.Exists Then
                ' Nothing is caught here, so the first failed delete ends the loop with an
                ' exception, and the message and bar reset below are skipped.
                My.Computer.FileSystem.DeleteDirectory(C.FullName, FileIO.DeleteDirectoryOption.DeleteAllContents)
            End If
        Next
        MessageBox.Show("終了しました")
        PB.Visible = False
    End Sub
End Class
