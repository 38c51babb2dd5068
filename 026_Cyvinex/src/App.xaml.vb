' At startup, reads a file path from the GAIJI value of a machine-wide registry key. When that
' path points to an existing file named EUDC.TTE, it replaces the "GlobalFont" resource with a
' family of Meiryo followed by that folder's #EUDC font. Any exception is swallowed, so the
' resource keeps its earlier value.
Imports System.IO
Imports Microsoft.Win32
Imports System.Reflection

Public Class Application

    Private Sub Application_Startup(ByVal sender As Object, ByVal e As System.Windows.StartupEventArgs) Handles Me.Startup
        Try
            Dim dir = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
            Dim fList As New List(Of String)

            Using regkey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Cyvinex\DE")
                If Not regkey Is Nothing Then
                    Dim tmp_s = CStr(regkey.GetValue("GAIJI", ""))
                    If Not tmp_s = "" Then
                        If System.IO.File.Exists(tmp_s) Then
                            ' The name comparison is case-sensitive, so a file named "eudc.tte" is
                            ' skipped.
                            If IO.Path.GetFileName(tmp_s) = "EUDC.TTE" Then
                                Dim p2 = IO.Path.Combine(IO.Path.GetDirectoryName(tmp_s), "#EUDC")
                                ' Example: C:\Fonts\EUDC.TTE becomes C:/Fonts/#EUDC, which is
                                ' joined after Meiryo with a comma.
                                p2 = p2.Replace("\", "/")
                                fList.Add("Meiryo")
                                fList.Add(p2)
                                Application.Current.Resources("GlobalFont") = New System.Windows.Media.FontFamily(String.Join(",", fList.ToArray))
                            End If
                        End If
                    End If
                End If
            End Using

        Catch ex As Exception

        End Try
    End Sub
End Class
