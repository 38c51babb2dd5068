' Handles application-wide events. An unhandled exception on the UI thread is shown in a message
' box, marked handled, and then the application shuts down. At startup the process exits at once
' unless it is the first instance. A registry-backed settings object then decides whether the
' start window becomes DeLight.xaml, based on its light flag. Next a font path is read from the
' local-machine registry; when it names an existing EUDC.TTE, the GlobalFont resource is replaced
' by a family list of Meiryo followed by that font location. Failures in either step are
' swallowed, leaving the earlier values in place.
Imports System.Windows
Imports System.Windows.Media
Imports BaseSetting
Imports Microsoft.Win32
Imports SingleInstanceHelper

Class Application

    ' アプリケーション レベルのイベント (例: Startup、Exit、DispatcherUnhandledException など)
    ' はここで処理できます。

    Private Sub Application_DispatcherUnhandledException(sender As Object,
                                                         e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs) _
        Handles Me.DispatcherUnhandledException
            ' The full exception text, including its stack trace, is shown before the handled flag
            ' stops the default crash; Shutdown then ends the application, so no recovery is
            ' attempted.
            MessageBox.Show(e.Exception.ToString())
            'エラーでアプリケーションは終了する
            e.Handled = True
            Shutdown()
        End Sub

    Private Sub Application_Startup(ByVal sender As Object, _
                                    ByVal e As System.Windows.StartupEventArgs) Handles Me.Startup
        '多重起動チェック
        If SingleInstanceApp.Helper.IsFirstInstance = False Then
            ' Environment.Exit ends the process immediately, before any window is created, so none
            ' of the later startup steps run for a second instance.
            Environment.Exit(0)
        End If

        ' Any failure while reading the settings leaves StartupUri as it was, so the light window
        ' is chosen only on a successful read with the flag set.
        Try
            '軽量版か判断する
            Dim reg As Cyvinex.GlobalRegistry = New Cyvinex.GlobalRegistry(False, False, False)
            Dim conInfo As Cyvinex.IINInfo = reg.GetIinInfo
            If conInfo.LightFlg = True Then
                Me.StartupUri = New Uri("DeLight.xaml", _
                                        UriKind.Relative)
            End If
        Catch ex As Exception
        End Try

        '外字を使用するフォントをCSSに反映する
        Try
            'https://social.msdn.microsoft.com/Forums/ja-JP/c1b748dc-8134-46f6-9333-3f9af059f6cb/?forum=vblanguageja

            Dim exePath As String = _
                System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)

            Dim list = New List(Of String)

            'レジストリから外字フォルダを探す
            Using regkey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Cyvinex\DE")
                If Not regkey Is Nothing Then
                    ' A missing GAIJI value yields the empty-string default, which the next check
                    ' treats the same as a file that does not exist.
                    Dim gaiji As String = regkey.GetValue("GAIJI", "")
                    If gaiji <> "" AndAlso IO.File.Exists(gaiji) = True Then
                        '外字フォルダ(EUDC.TTE) のパスを含む部品、拡張子を含まない
                        If IO.Path.GetFileName(gaiji) = "EUDC.TTE" Then
                            Dim dir As String = IO.Path.GetDirectoryName(gaiji)
                            ' In a WPF font family reference, the part after # names the family to
                            ' look for among the fonts at the location before it.
                            Dim filePath = System.IO.Path.Combine(dir, "#EUDC")
                            ' Backslashes become forward slashes so the folder is written in the
                            ' URI-style form used by the font reference.
                            filePath = filePath.Replace("\", "/")
                            ' The family list falls back in order, so characters missing from
                            ' Meiryo come from the font file. Example: "C:\F\EUDC.TTE" gives
                            ' "Meiryo,C:/F/#EUDC".
                            list.Add("Meiryo")
                            list.Add(filePath)
                            '外字フォルダの設定
                            Resources("GlobalFont") = New FontFamily( _
                                          String.Join(",", list.ToArray))
                        End If
                    End If
                End If
            End Using
        Catch ex As Exception

        End Try
    End Sub

End Class
