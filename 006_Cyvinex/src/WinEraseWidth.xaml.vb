' Dialog for picking an eraser size from six buttons. On load it highlights the button whose Tag
' matches the preset EraseWidth. A click stores the chosen Tag back in EraseWidth and closes with
' True.
Imports System.Windows
Imports System.Windows.Controls

Public Class WinEraseWidth
  Public Property EraseWidth As Integer
  Private Sub Cmd_Click(sender As Object, e As RoutedEventArgs) Handles Cmd1.Click,
                                                                        Cmd2.Click,
                                                                        Cmd3.Click,
                                                                        Cmd4.Click,
                                                                        Cmd5.Click,
                                                                        Cmd6.Click
    ' Tag comes from XAML as a string, "1" to "6": KarteControl.EraseWidth's squares of 8, 16 and 24
    ' (1 to 3) and circles of the same sizes (4 to 6).
    EraseWidth = CInt(CType(sender, Button).Tag)
    ' Setting DialogResult closes the window, and the caller reads EraseWidth afterwards.
    Me.DialogResult = True
  End Sub

  Private Sub WinPenWidth_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    'MainGrdのButtonをなめて、Btn.Tag = Me.EraseWidthなら、Grid.Backgroundを強調色にして、抜ける
    For Each child In MainGrd.Children
      If TypeOf (child) Is Button Then
        Dim btn As Button = CType(child, Button)
        ' Tag holds a string from XAML, so this match depends on VB converting it for comparison
        ' with the integer. When nothing matches, no button is highlighted.
        If btn.Tag = EraseWidth Then
          CType(btn.Content, Grid).Background = Me.FindResource("BG")
          Exit Sub
        End If
      End If
    Next
  End Sub
End Class
