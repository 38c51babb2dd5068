''' <summary>
''' Extending the licence expiry: shows the expiry of IInfo and starts the licence extension
''' program (LicenseExtension.exe, part 007), which checks the code from the maker and writes the
''' new expiry. Nothing here changes the licence.
''' </summary>
Public Class WinEncyo
    Public Property gr As GlobalRegistry
    Public Property BS As BaseSettingInfo
    Public Property IInfo As IINInfo

    Private Sub WinEncyo_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        tMessage.Text = "有効期限：" & IInfo.YukoKigen.ToString("yyyy/MM/dd") & vbCrLf & vbCrLf &
            "有効期限を延長するには、サポートセンターから届いた延長コードを入力して下さい。"
    End Sub

    Private Sub CmdEncyo_Click(sender As Object, e As RoutedEventArgs) Handles CmdEncyo.Click
        Try
            Process.Start(NFil.GetFullPath(gr.GetApplicationFolder(), "LicenseExtension.exe"))
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        Close()
    End Sub

    Private Sub CmdClose_Click(sender As Object, e As RoutedEventArgs) Handles CmdClose.Click
        Close()
    End Sub
End Class
