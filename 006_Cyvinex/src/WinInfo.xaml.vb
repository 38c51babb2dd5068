' Information window whose only action closes itself.
Imports System.Windows

Public Class WinInfo
  Private Sub CmdClose_Click(sender As Object, e As RoutedEventArgs) Handles CmdClose.Click
    Me.Close()
  End Sub
End Class
