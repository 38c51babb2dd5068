' Dialog that edits one name in tMeisyo: OK trims it and closes with True; Cancel closes with
' False.
Imports System.Windows

Public Class WinChangeMeisyo
  Private Sub CmdOK_Click(sender As Object, e As RoutedEventArgs) Handles CmdOK.Click
    tMeisyo.Text = Trim(tMeisyo.Text)
    ' A blank or all-space entry leaves the dialog open.
    If Not String.IsNullOrEmpty(tMeisyo.Text) Then
      DialogResult = True
    End If
  End Sub

  Private Sub CmdCancel_Click(sender As Object, e As RoutedEventArgs) Handles CmdCancel.Click
    DialogResult = False
  End Sub

  Private Sub WinChangeMeisyo_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    tMeisyo.Focus()
    tMeisyo.SelectAll()
  End Sub
End Class
