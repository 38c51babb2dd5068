' At startup, looks up a gaiji font path in the local-machine registry and, when it names an
' existing EUDC.TTE, sets the GlobalFont resource to Meiryo with that folder's #EUDC font as
' fallback.
Imports System.IO
Imports Microsoft.Win32
Imports System.Reflection
Imports System.Windows.Media
Imports System.Collections.Generic
Partial Public Class Application

	Public Sub New()
	End Sub

    Private Sub Application_Startup(ByVal sender As Object, ByVal e As System.Windows.StartupEventArgs) Handles Me.Startup
		Try
			Dim appDir As String = Path.GetDirectoryName([Assembly].GetExecutingAssembly().Location)
			Dim cache As New List(Of String)()

			' A missing key yields Nothing and leaves GlobalFont unset; any exception in this
			' block is ignored by the empty Catch.
			Using key As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Cyvinex\DE")
				If key IsNot Nothing Then
					Dim gaiji As String = CStr(key.GetValue("GAIJI", ""))
					If gaiji <> "" AndAlso File.Exists(gaiji) AndAlso Path.GetFileName(gaiji) = "EUDC.TTE" Then
						Dim defaultFont As String = Path.Combine(Path.GetDirectoryName(gaiji), "#EUDC")
						' Example: C:\Fonts\#EUDC becomes C:/Fonts/#EUDC.
						defaultFont = defaultFont.Replace("\", "/")

                        cache.Add("Meiryo")
                        cache.Add(defaultFont)
                        ' WPF tries comma-separated families in order, so the EUDC font supplies
                        ' glyphs that Meiryo lacks.
                        Me.Resources("GlobalFont") = New FontFamily(String.Join(",", cache.ToArray()))
                    End If
                End If
            End Using
		Catch ex As Exception

        End Try
    End Sub
End Class
