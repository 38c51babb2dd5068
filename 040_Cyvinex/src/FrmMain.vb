' Converts AVI videos in patient folders to MP4 by running VideoConverterRun.exe once per file,
' then updates each video's XML sidecar. Folders come either from a typed number range or from
' every numeric-named folder under the base folder. The converter reports success through the HKCU
' value ONE_VIDEO_CONVERT_FLG. It is reset to 0 before each run and read back afterwards. On
' success the sidecar is repointed to the .mp4 and marked VideoMP4, and the AVI is deleted only if
' that save succeeds. CmdStd separately rewrites .avi references in Master\StdMovie.xml to .mp4,
' and asks the user to run it only after the conversion.
Imports System.IO
Imports Microsoft.Win32
Imports System.Text

Public Class FrmMain

    ''' <summary>
    ''' Full path of the converter executable in the application's startup folder, set in
    ''' FrmMain_Load before any click can use it.
    ''' </summary>
    Private ConPath As String
    Private gr As New GlobalRegistry(False, True, False, False)
    ''' <summary>
    ''' Initialized from gr, so it relies on gr being declared above it, since field initializers
    ''' run in declaration order.
    ''' </summary>
    Private BS As BaseSettingInfo = gr.BS

    ''' <summary>
    ''' When checked, the range boxes are cleared and locked, and CmdOK scans every numeric folder
    ''' under the base folder instead.
    ''' </summary>
    Private Sub ChkAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkAll.CheckedChanged
        If ChkAll.Checked = True Then
            ts.Text = ""
            te.Text = ""
            ts.Enabled = False
            te.Enabled = False
        Else
            ts.Enabled = True
            te.Enabled = True
        End If
    End Sub

    Private Sub FrmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Index 3 maps to 8,000,000 in CmdOK's bitrate table, so that is the default.
        Cmbbitrate.SelectedIndex = 3
        ConPath = Path.Combine(Application.StartupPath, "VideoConverterRun.exe")
    End Sub


    Private Sub CmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdOK.Click
        Dim F_Error As Boolean = False
        Dim S_Error As String = ""

        ' The form stays disabled for the whole run because the DoEvents loops below would
        ' otherwise let the buttons be clicked again mid-run. The Finally re-enables it on every
        ' exit path, an error included.
        Me.Enabled = False
        Try

            Dim XPatientDirs As New List(Of DirectoryInfo)()

            Dim Bitrate As Long
            ' SelectedIndex -1 (nothing selected) falls to Case Else and gets 2,000,000.
            Select Case Cmbbitrate.SelectedIndex
                Case 0
                    Bitrate = 1000000
                Case 1
                    Bitrate = 2000000
                Case 2
                    Bitrate = 4000000
                Case 3
                    Bitrate = 8000000
                Case Else
                    Bitrate = 2000000
            End Select

            If Not ChkAll.Checked Then
                If ts.Text = "" OrElse Not IsNumeric(ts.Text) Then
                    MessageBox.Show("開始番号を入力してください")
                    Me.Enabled = True
                    Exit Sub
                End If
                ' An empty end number means a single folder: start "12" with end "" converts
                ' folder 12 only. If the end is below the start, the loop runs zero times and the
                ' run finishes with nothing done.
                If te.Text = "" OrElse Not IsNumeric(te.Text) Then
                    te.Text = ts.Text
                End If
                For i As Integer = CLng(ts.Text) To CLng(te.Text)
                    ' The folder may not exist; the Exists check in the main loop skips it.
                    XPatientDirs.Add(New DirectoryInfo(gr.GetPatientFolder(CStr(i))))
                Next
            Else
                Dim BaseDir As New DirectoryInfo(gr.GetBaseFolder())
                For Each XDirectoryInfo As DirectoryInfo In BaseDir.GetDirectories()
                    If IsNumeric(XDirectoryInfo.Name) Then
                        XPatientDirs.Add(XDirectoryInfo)
                    End If
                Next
            End If

            ' Maximum is one more than the count so the per-folder increments never exceed it; it
            ' is set to Maximum after the loop.
            PB1.Maximum = XPatientDirs.Count + 1
            PB1.Value = 0

            ' Mono keeps an open key's values in memory and never sees what the converter writes,
            ' so the key is opened anew before and after each conversion.
            For Each XPatientDir As DirectoryInfo In XPatientDirs
                If XPatientDir.Exists Then
                    Dim FileLst As New List(Of FileInfo)()
                    ' AllDirectories also picks up AVI files in subfolders of the patient folder.
                    For Each XFile As FileInfo In XPatientDir.GetFiles("*.avi", SearchOption.AllDirectories)
                        FileLst.Add(XFile)
                    Next
                    PB2.Maximum = FileLst.Count + 1
                    PB2.Value = 0
                    For Each XFile As FileInfo In FileLst
                        ' The MP4 target and the XML sidecar share the AVI's folder and base name,
                        ' e.g. a.avi gives a.mp4 and a.xml.
                        Dim XNewFile As String = Path.Combine(XFile.Directory.FullName, Path.GetFileNameWithoutExtension(XFile.Name) + ".mp4")
                        Dim XOldXMLFileName As String = Path.Combine(XFile.Directory.FullName, Path.GetFileNameWithoutExtension(XFile.Name) + ".xml")

                        Dim IInfo As ImageInfomation = DirectCast(GlobalRegistry.NXmlClass.LoadXmlClass(XOldXMLFileName, GetType(ImageInfomation)), ImageInfomation)
                        ' If no record is returned, the file is skipped without being counted as
                        ' an error.
                        If Not IInfo Is Nothing Then
                            If IInfo.ExeID = ExeIDEnum.Video Or _
                                    IInfo.ExeID = ExeIDEnum.VideoOld Then
                                If Not File.Exists(XOldXMLFileName) Then
                                    ' Continue For also skips the PB2 step at the bottom, so PB2
                                    ' can end short until it is forced to Maximum.
                                    Continue For
                                End If

                                Using KeyC As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Cyvinex\DE\Temp")
                                    ' The flag is cleared first so a 1 left by an earlier
                                    ' conversion is not mistaken for this one's success.
                                    KeyC.SetValue("ONE_VIDEO_CONVERT_FLG", 0, RegistryValueKind.DWord)
                                End Using

                                '起動パス、起動オプションの設定 
                                Dim psi As New ProcessStartInfo(ConPath)
                                Dim A As New StringBuilder()
                                ' Paths are quoted so spaces survive, e.g. /s "C:\P\1\a.avi" /t
                                ' "C:\P\1\a.mp4" /b 8000000.
                                A.Append(" /s """ + XFile.FullName + """")
                                A.Append(" /t """ + XNewFile + """")
                                A.Append(" /b " + CStr(Bitrate))
                                psi.Arguments = A.ToString()
                                'アプリケーションの起動 
                                Dim p As Process = Process.Start(psi)
                                ' Polls every 300 ms and pumps messages so the window keeps
                                ' painting while the converter runs.
                                While (Not p.HasExited)
                                    System.Threading.Thread.Sleep(300)
                                    System.Windows.Forms.Application.DoEvents()
                                End While
                                Dim Converted As Boolean
                                Using KeyC As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Cyvinex\DE\Temp")
                                    ' A missing value reads as the default 0 and counts as a
                                    ' failure.
                                    Converted = KeyC.GetValue("ONE_VIDEO_CONVERT_FLG", 0) = 1
                                End Using
                                If Converted Then
                                    ' SourceFile stores only the file name, with no folder,
                                    ' matching a sidecar that sits beside its video.
                                    IInfo.SourceFile = Path.GetFileNameWithoutExtension(XFile.Name) + ".mp4"
                                    IInfo.ExeID = ExeIDEnum.VideoMP4
                                    If GlobalRegistry.NXmlClass.SaveXmlClass(XOldXMLFileName, IInfo, GetType(ImageInfomation), False, gr) Then
                                        Try
                                            ' A failed delete is ignored, leaving the AVI beside
                                            ' the new MP4 while the XML already points to the MP4.
                                            File.Delete(XFile.FullName)
                                        Catch ex As Exception
                                        End Try
                                    End If
                                Else
                                    F_Error = True
                                    ' Failures are collected and shown together in FrmLog once
                                    ' every folder has been processed.
                                    S_Error += XFile.FullName + "はコンバートできませんでした" + vbCrLf
                                End If
                            End If
                        End If
                        PB2.Value += 1
                        System.Windows.Forms.Application.DoEvents()
                    Next
                End If
                PB1.Value += 1
            Next

            PB1.Value = PB1.Maximum
            PB2.Value = PB2.Maximum

            If Not F_Error Then
                MessageBox.Show("コンバートが完了しました")
            Else
                MessageBox.Show("エラーが発生しています。")
                Dim F As New FrmLog()
                F.Txt.Text = S_Error
                F.ShowDialog()
            End If

            Me.Enabled = True
        Finally
            Me.Enabled = True
        End Try
    End Sub

    Private Sub CmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdCancel.Click
        Close()
    End Sub

    Private Sub CmdStd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdStd.Click
        If MessageBox.Show("この作業はビデオコンバート後に行ってください。続行してもよろしいですか", "確認", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
            Exit Sub
        End If

        ' With no master file there is nothing to rewrite.
        If Not File.Exists(Path.Combine(gr.GetBaseFolder(), "Master\StdMovie.xml")) Then
            MessageBox.Show("この作業は必要ありません")
            Exit Sub
        End If

        Dim SVList As List(Of StdMovie) = DirectCast(GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(gr.GetBaseFolder(), "Master\StdMovie.xml"), GetType(List(Of StdMovie))), List(Of StdMovie))

        If Not SVList Is Nothing Then
            For Each SV As StdMovie In SVList
                ' The extension is compared lowercased, and the last four characters are replaced,
                ' so "intro.AVI" becomes "intro.mp4". The MP4 file's existence is not checked.
                If StrConv(Path.GetExtension(SV.Video), VbStrConv.Lowercase) = ".avi" Then
                    SV.Video = SV.Video.Substring(0, SV.Video.Length - 4) + ".mp4"
                End If
            Next
            If GlobalRegistry.NXmlClass.SaveXmlClass(Path.Combine(gr.GetBaseFolder(), "Master\StdMovie.xml"), SVList, GetType(List(Of StdMovie)), False, Nothing) Then
                MessageBox.Show("変換作業が完了しました")
            Else
                MessageBox.Show("変換作業に失敗しました", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Else
            MessageBox.Show("この作業は必要ありません")
        End If

    End Sub


End Class
