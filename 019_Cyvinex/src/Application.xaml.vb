Imports Microsoft.Win32
Imports System.Windows

''' <summary>
''' アプリケーション
''' </summary>
Partial Public Class Application
    Inherits Windows.Application

    ''' <summary>
    ''' スタートアップ処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Application_Startup(ByVal sender As Object, ByVal e As StartupEventArgs) Handles MyBase.Startup
        ' Any error while reading the registry or building the font is dropped, so startup goes on
        ' and GlobalFont is simply left unset.
        Try


            ''' 日本語にすると環境によっていろんな名前になるので英語にしている
            Dim strExePath As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
            Dim fonts As New List(Of String)


            ' The key is read from HKLM and closed by Using; if it does not exist, reg is Nothing
            ' and no global font is set.
            Using reg As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Cyvinex\DE")
                If Not reg Is Nothing Then

                    '外字情報を取得
                    Dim EUDC As String = CStr(reg.GetValue("GAIJI", ""))
                    ' GetValue returns "" when GAIJI is absent, so a missing value and an empty
                    ' one are treated the same.
                    If EUDC <> "" Then
                        '外字ファイルが存在する場合
                        If System.IO.File.Exists(EUDC) Then
                            '外字ファイル名が EUDC.TTE の場合
                            If System.IO.Path.GetFileName(EUDC) = "EUDC.TTE" Then
                                '外字フォント
                                Dim strGaiji As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(EUDC), "#EUDC")
                                '外字パスの編集
                                strGaiji = strGaiji.Replace("\", "/")

                                '外字フォントの設定　1) #EUDC
                                fonts.Add("Meiryo")
                                ' Order matters: the comma list falls back left to right, so
                                ' Meiryo is tried first and the EUDC font only for glyphs it
                                ' lacks. For example, C:\X\EUDC.TTE gives "Meiryo,C:/X/#EUDC".
                                fonts.Add(strGaiji)


                                '外字をフォントグローバル設定
                                Me.Resources("GlobalFont") = New System.Windows.Media.FontFamily(String.Join(",", fonts.ToArray))
                            End If
                        End If
                    End If

                End If

            End Using

        Catch ex As Exception

        End Try
    End Sub

    Friend ReadOnly Property Info As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        <DebuggerHidden()>
        Get
            ' A new AssemblyInfo is built on every access.
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property
End Class
