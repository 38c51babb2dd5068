' Runs as a console updater that reads the install, data and system folders and the current
' version from a machine-wide registry key, stops a fixed set of helper processes, restarts IIS,
' then walks a version chain loaded from master\v.xml in the data folder. Each step whose
' OldVersion matches the stored version copies that version's Plus, Sys and DCF folders through
' CopyFolder and then stores the new version, so chained steps run until no entry matches. Module
' fields carry the paths, the application name and the reboot flag from Main to the message
' routines. Every outcome ends on a console screen that waits for Enter, and only the success and
' NewUpdateRun.exe paths go on to start DSet.exe.
Imports Microsoft.Win32

Module Module1
    Private DCFFolder As String
    Private appPath As String
    Private AppName As String
    ''' <summary>
    ''' Set only after a listed process is actually killed, because Kill throws before the
    ''' assignment. NewRunMessage and Complete then switch to their reboot wording.
    ''' </summary>
    Private RebootFlg As Boolean = False
    Sub Main()

        Try

            ' CreateSubKey opens the key for writing and creates it if absent, so without
            ' elevation it can raise the access exceptions caught at the end of Main.
            Using RegDE As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Cyvinex\DE")
                Dim appver As Single
                Dim newver As Single
                AppName = CType(RegDE.GetValue("AppName", "達人プラス"), String)
                appPath = CType(RegDE.GetValue("InstallDir"), String)
                DCFFolder = CType(RegDE.GetValue("BaseFolder"), String)
                ' A missing Version value defaults to 6. Stored values are strings written as
                ' "0.00" by the loop below and are converted back to Single here.
                appver = CType(RegDE.GetValue("Version", 6), Single)
                Try
                    ' Each process is handled in its own Try, so one that has already exited or
                    ' refuses Kill does not stop the scan.
                    Dim processList() As System.Diagnostics.Process = System.Diagnostics.Process.GetProcesses()
                    For Each p As System.Diagnostics.Process In processList
                        Try
                            If p.ProcessName = "CheckAsahi" Then
                                p.Kill()
                                RebootFlg = True
                            ElseIf p.ProcessName = "CheckSirona" Then
                                p.Kill()
                                RebootFlg = True
                            ElseIf p.ProcessName = "DCFWatcher" Then
                                p.Kill()
                                RebootFlg = True
                            ElseIf p.ProcessName = "CheckQRware" Then
                                p.Kill()
                                RebootFlg = True
                            ElseIf p.ProcessName = "CheckNavic" Then
                                p.Kill()
                                RebootFlg = True
                            End If
                        Catch ex As Exception
                        End Try
                    Next p
                Catch ex As Exception
                End Try
                Try
                    ' Runs iisreset hidden and waits up to 30000 ms; a failure or timeout does not
                    ' stop the update.
                    Shell("iisreset.exe", AppWinStyle.Hide, True, 30000)
                Catch ex As Exception
                End Try
                Console.WriteLine(AppName & "のアップデート中です。しばらくこのままお待ち下さい。")
                ' Keeps the wait message on screen for 10 seconds before clearing it and starting
                ' the file work.
                Threading.Thread.Sleep(10000)
                Console.Clear()

                ' A null result ends the run with DCFError before any file is copied or the
                ' version is changed.
                Dim VersionList As List(Of VersionItem) = CType(NXmlClass.LoadXmlClass(NFil.GetFullPath(DCFFolder, "master\v.xml"), GetType(List(Of VersionItem))), List(Of VersionItem))
                If VersionList Is Nothing Then
                    Call DCFError()
                    Exit Sub
                End If


                Do While True
                    ' Checked at the top of every pass, so the file is caught whether it was
                    ' already present or was placed by the previous step's Plus copy. The chain
                    ' then stops and the user is asked to rerun as administrator.
                    If NFil.FileExt(appPath, "NewUpdateRun.exe") Then
                        ' A PRINT_ENGINE of 0 selects PdfViewer1.dll. Any other value, or a
                        ' missing one (default 1), selects PdfViewer2.dll, which is copied to
                        ' PdfViewer.dll.
                        If RegDE.GetValue("PRINT_ENGINE", 1) = 0 Then
                            NFil.FileCopy(System.IO.Path.Combine(appPath, "PdfViewer1.dll"), System.IO.Path.Combine(appPath, "PdfViewer.dll"), False)
                        Else
                            NFil.FileCopy(System.IO.Path.Combine(appPath, "PdfViewer2.dll"), System.IO.Path.Combine(appPath, "PdfViewer.dll"), False)
                        End If
                        Call CallRegeDll()
                        Call NewRunMessage()
                        Process.Start(System.IO.Path.Combine(appPath, "DSet.exe"))
                        Exit Sub
                    End If
                    ' Re-read on each pass, so the version just written becomes the key for the
                    ' next lookup. For example, entries 6→6.5 and 6.5→7 run in two passes: "6.50"
                    ' is stored, read back as 6.5, and matches the second entry.
                    appver = CType(RegDE.GetValue("Version", 6), Single)
                    ' The first entry whose OldVersion equals the stored version is used and later
                    ' duplicates are ignored. No match ends the chain.
                    Dim ver As VersionItem = VersionList.Where(Function(c) c.OldVersion = appver).FirstOrDefault
                    If ver Is Nothing Then
                        Exit Do
                    End If
                    newver = ver.NewVersion
                    Dim Des As String = CType(RegDE.GetValue("InstallDir"), String)
                    ' Folders are named by the new version with two decimals, so 7 gives
                    ' Master\dSys\7.00\Plus. A failed copy exits Main before Version is updated,
                    ' so the same step is attempted again on the next run.
                    If Not CopyFolder(NFil.GetFullPath(DCFFolder, "Master\dSys\" & newver.ToString("0.00") & "\Plus"), Des) Then
                        Exit Sub
                    End If
                    Dim Src As String = NFil.GetFullPath(DCFFolder, "Master\dSys\" & newver.ToString("0.00") & "\Sys")
                    ' Falls back to the Windows system directory when the registry has no
                    ' SystemFolder value.
                    Des = CType(RegDE.GetValue("SystemFolder", Environment.GetFolderPath(Environment.SpecialFolder.System)), String)
                    If Not CopyFolder(Src, Des) Then
                        Exit Sub
                    End If

                    Src = NFil.GetFullPath(DCFFolder, "Master\dSys\" & newver.ToString("0.00") & "\DCF")
                    Des = DCFFolder
                    ' Only the DCF copy uses OWCheck, so existing data files are kept unless a
                    ' matching .ow marker sits beside the source file.
                    If Not CopyFolder(Src, Des, True) Then
                        Exit Sub
                    End If

                    ' Reached only after all three copies succeed, so an interrupted step leaves
                    ' the old version in place.
                    RegDE.SetValue("Version", newver.ToString("0.00"), RegistryValueKind.String)
                    ' A step to its own version is applied once.
                    If newver = appver Then
                        Exit Do
                    End If
                Loop

                ' The viewer DLL choice and the RegeDll launch also run when no step matched.
                If RegDE.GetValue("PRINT_ENGINE", 1) = 0 Then
                    NFil.FileCopy(System.IO.Path.Combine(appPath, "PdfViewer1.dll"), System.IO.Path.Combine(appPath, "PdfViewer.dll"), False)
                Else
                    NFil.FileCopy(System.IO.Path.Combine(appPath, "PdfViewer2.dll"), System.IO.Path.Combine(appPath, "PdfViewer.dll"), False)
                End If
                Call CallRegeDll()

                RegDE.Close()
                ' appver holds the version stored by the last step, or the current one when no
                ' step matched.
                Call Complete(appver)


                ' Complete blocks on ReadLine, so DSet.exe starts only after the user dismisses
                ' the completion screen.
                Process.Start(System.IO.Path.Combine(appPath, "DSet.exe"))
            End Using

        Catch ex As Exception When TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is Security.SecurityException
            ' The machine-wide settings can be written only by an administrator.
            Call NoAdminError()
        Catch ex As Exception
            ' Any other exception shows its message and ends without starting DSet.exe.
            Call ExceptionError(ex.Message.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Launches RegeDll.exe minimized without waiting for it. A missing file or start failure is
    ''' ignored.
    ''' </summary>
    Private Sub CallRegeDll()
        Try
            Dim pstr As ProcessStartInfo = New ProcessStartInfo
            pstr.FileName = System.IO.Path.Combine(appPath, "RegeDll.exe")
            pstr.WindowStyle = ProcessWindowStyle.Minimized
            Process.Start(pstr)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Copies every file under Src, recursively, to the same relative path under Des. It returns
    ''' False only after WriteError has shown a file that could be neither copied nor replaced. With
    ''' OWCheck, an existing destination file is left alone unless the source has a companion
    ''' "&lt;name&gt;.ow" marker. The .ow files themselves are never copied.
    ''' </summary>
    Public Function CopyFolder(ByVal Src As String, ByVal Des As String, Optional ByVal OWCheck As Boolean = False) As Boolean
        ' A missing source folder counts as success, so a version step may omit any of its three
        ' folders.
        If Not System.IO.Directory.Exists(Src) Then
            Return True
        End If

        Dim di As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(Src)
        ' The relative path is taken by stripping the folder's full name and a separator, written
        ' as the file names are. For example, Src "X\Sys" and file "X\Sys\a\b.dll" give Des\a\b.dll.
        Dim fp As String = di.FullName & IO.Path.DirectorySeparatorChar
        For Each fileInfo As System.IO.FileInfo In di.GetFiles("*.*", System.IO.SearchOption.AllDirectories)
            Dim fn As String = Replace(fileInfo.FullName, fp, "")
            Dim dfn As String = NFil.GetFullPath(Des, fn)
            Dim dfp As String = System.IO.Path.GetDirectoryName(dfn)

            ' Errors creating the folder are ignored here; the copy below then fails and reports
            ' the file instead.
            If Not System.IO.Directory.Exists(dfp) Then
                Try
                    Call System.IO.Directory.CreateDirectory(dfp)
                Catch ex As Exception
                End Try
            End If
            If fileInfo.Extension.ToLower = ".ow" Then
                Continue For
            End If
            If OWCheck Then
                ' For example, with OWCheck, a.cfg already present in Des is skipped unless
                ' a.cfg.ow exists next to the source a.cfg.
                If Not NFil.FileExt(fileInfo.FullName & ".ow") Then
                    If NFil.FileExt(dfn) Then
                        Continue For
                    End If
                End If
            End If
            ' When the overwrite fails, the target is deleted and copied once more. If even the
            ' delete fails, the listed glyphicons font files are skipped silently and any other
            ' file aborts the whole folder copy.
            If Not NFil.FileCopy(fileInfo.FullName, dfn, True) Then
                If NFil.FileDelete(dfn) Then
                    If NFil.FileCopy(fileInfo.FullName, dfn, True) Then
                        Call NFil.FileDelete(fileInfo.FullName & ".ow")
                    Else
                        Call WriteError(fileInfo.FullName)
                        Return False
                    End If
                Else
                    If fileInfo.Name = "glyphicons-halflings-regular.eot" _
                    OrElse fileInfo.Name = "glyphicons-halflings-regular.svg" _
                    OrElse fileInfo.Name = "glyphicons-halflings-regular.ttf" _
                    OrElse fileInfo.Name = "glyphicons-halflings-regular.woff" _
                    OrElse fileInfo.Name = "glyphicons-halflings-regular.woff2" Then
                        Continue For
                    End If
                    Call WriteError(fileInfo.FullName)
                    Return False
                End If
            Else
                ' The progress line is printed only when the first copy attempt succeeds.
                Console.WriteLine(dfn & "をコピー中です。")
            End If
            ' After a forced copy, the source marker is deleted, so the same data file is
            ' overwritten only once for each marker placed.
            If OWCheck Then
                If NFil.FileExt(fileInfo.FullName & ".ow") Then
                    Call NFil.FileDelete(fileInfo.FullName & ".ow")
                End If
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Shown when NewUpdateRun.exe is found and asks the user to start the application with "Run as
    ''' administrator". AppName appears only in the RebootFlg variant, which also asks for a restart
    ''' first. Waits for Enter.
    ''' </summary>
    Public Sub NewRunMessage()
        Console.BackgroundColor = ConsoleColor.Magenta
        Console.ForegroundColor = ConsoleColor.White
        Console.Clear()
        Console.WriteLine("＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊")
        Console.WriteLine("＊")
        Console.WriteLine("＊")
        Console.WriteLine("＊")
        If RebootFlg Then
            Console.WriteLine("＊　　　コンピュータの再起動後アップデートを完了する為に")
            Console.WriteLine("＊　　　" & AppName & "のアイコンを右クリックし、")
        Else
            Console.WriteLine("＊　　　アップデートを完了する為に達人プラスのアイコンを右クリックし、")
        End If
        Console.WriteLine("＊　　　「管理者として実行」を左クリックしてください。")
        Console.WriteLine("＊")
        Console.WriteLine("＊　　　何かキーを押してください")
        Console.WriteLine("＊")
        Console.WriteLine("＊")
        Console.WriteLine("＊")
        Console.WriteLine("＊")
        Console.WriteLine("＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊")
        Console.ReadLine()
    End Sub
    ''' <summary>
    ''' Red screen reporting that the data folder cannot be reached and the update did not finish.
    ''' Waits for Enter.
    ''' </summary>
    Public Sub DCFError()
        Console.BackgroundColor = ConsoleColor.Red
        Console.ForegroundColor = ConsoleColor.White
        Console.Clear()
        Console.WriteLine("＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊")
        Console.WriteLine("＊")
        Console.WriteLine("＊")
        Console.WriteLine("＊")
        Console.WriteLine("＊　　　データフォルダにアクセスできません")
        Console.WriteLine("＊　　　アップデートは完了しませんでした")
        Console.WriteLine("＊")
        Console.WriteLine("＊　　　何かキーを押してください")
        Console.WriteLine("＊")
        Console.WriteLine("＊")
        Console.WriteLine("＊")
        Console.WriteLine("＊")
        Console.WriteLine("＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊")
        Console.ReadLine()
    End Sub
    ''' <summary>
    ''' Str is the source file path that could not be written. It is printed at the bottom of the
    ''' box, beneath the restart request.
    ''' </summary>
    Public Sub WriteError(ByVal Str As String)
        Console.BackgroundColor = ConsoleColor.Red
        Console.ForegroundColor = ConsoleColor.White
        Console.Clear()
        Console.WriteLine("＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊")
        Console.WriteLine("＊")
        Console.WriteLine("＊")
        Console.WriteLine("＊")
        Console.WriteLine("＊　　　書込みが出来ないファイルがあります")
        Console.WriteLine("＊　　　コンピュータを再起動して下さい")
        Console.WriteLine("＊")
        Console.WriteLine("＊　　　アップデートは完了しませんでした")
        Console.WriteLine("＊")
        Console.WriteLine("＊　　　何かキーを押してください")
        Console.WriteLine("＊")
        Console.WriteLine("＊")
        Console.WriteLine("＊")
        Console.WriteLine("＊")
        Console.WriteLine("＊　　　" & Str)
        Console.WriteLine("＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊")
        Console.ReadLine()
    End Sub
    ''' <summary>
    ''' Msg, the exception text from Main, is printed below the box.
    ''' </summary>
    Public Sub ExceptionError(ByVal Msg As String)
        Console.BackgroundColor = ConsoleColor.Red
        Console.ForegroundColor = ConsoleColor.White
        Console.Clear()
        Console.WriteLine("＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊")
        Console.WriteLine("＊")
        Console.WriteLine("＊")
        Console.WriteLine("＊")
        Console.WriteLine("＊　　　原因不明のエラーが発生しました")
        Console.WriteLine("＊　　　コンピュータを再起動して下さい")
        Console.WriteLine("＊")
        Console.WriteLine("＊　　　アップデートは完了しませんでした")
        Console.WriteLine("＊")
        Console.WriteLine("＊　　　何かキーを押してください")
        Console.WriteLine("＊")
        Console.WriteLine("＊")
        Console.WriteLine("＊")
        Console.WriteLine("＊")
        Console.WriteLine("＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊")
        Console.WriteLine("")
        Console.WriteLine(Msg)
        Console.ReadLine()
    End Sub
    ''' <summary>
    ''' Shown when opening or writing the registry key is refused. It asks for "Run as
    ''' administrator" and waits for Enter.
    ''' </summary>
    Public Sub NoAdminError()
        Console.BackgroundColor = ConsoleColor.Red
        Console.ForegroundColor = ConsoleColor.White
        Console.Clear()
        Console.WriteLine("＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊")
        Console.WriteLine("＊")
        Console.WriteLine("＊")
        Console.WriteLine("＊")
        Console.WriteLine("＊　　　管理者として実行してください")
        Console.WriteLine("＊")
        Console.WriteLine("＊　　　アップデートは完了しませんでした")
        Console.WriteLine("＊")
        Console.WriteLine("＊　　　何かキーを押してください")
        Console.WriteLine("＊")
        Console.WriteLine("＊")
        Console.WriteLine("＊")
        Console.WriteLine("＊")
        Console.WriteLine("＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊")
        Console.WriteLine("")
        Console.ReadLine()
    End Sub
    ''' <summary>
    ''' vn is printed with two decimals, matching the format stored in the registry. The restart
    ''' line appears only when RebootFlg is set.
    ''' </summary>
    Public Sub Complete(ByVal vn As Single)
        Console.BackgroundColor = ConsoleColor.Blue
        Console.ForegroundColor = ConsoleColor.White
        Console.Clear()
        Console.WriteLine("＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊")
        Console.WriteLine("＊")
        Console.WriteLine("＊")
        Console.WriteLine("＊")
        Console.WriteLine("＊　　　" & vn.ToString("0.00") & "へのアップデートが、終了しました")
        If RebootFlg Then
            Console.WriteLine("＊　　　コンピュータの再起動を行って下さい")
        End If
        Console.WriteLine("＊　　　何かキーを押してください")
        Console.WriteLine("＊")
        Console.WriteLine("＊")
        Console.WriteLine("＊")
        Console.WriteLine("＊")
        Console.WriteLine("＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊")
        Console.ReadLine()
    End Sub

End Module
