''' <summary>
''' A notice of the light edition. Yes closes it with DialogResult True, No and Close with False;
''' DontShowReturnFlg tells the caller whether "do not show again" was ticked.
''' </summary>
Public Class WinMessage
    Public Property ID As Integer
    Public Property gr As GlobalRegistry
    Public Property URL As String = ""
    Public Property DontShowReturnFlg As Boolean = False

    ''' <summary>Shows the page of URL in place of the text.</summary>
    Public Sub Navigate()
        Try
            WB.Navigate(New Uri(URL))
        Catch ex As Exception
        End Try
    End Sub

    Private Sub CmdYes_Click(sender As Object, e As RoutedEventArgs) Handles CmdYes.Click
        DialogResult = True
    End Sub

    Private Sub CmdNo_Click(sender As Object, e As RoutedEventArgs) Handles CmdNo.Click, CmdClose.Click
        DialogResult = False
    End Sub

    Private Sub WinMessage_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing
        DontShowReturnFlg = GridHyoji.Visibility = Visibility.Visible AndAlso ChkHyoji.IsChecked = True
    End Sub
End Class
