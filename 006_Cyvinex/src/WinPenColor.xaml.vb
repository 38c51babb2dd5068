' Shows four buttons that each set PenColor to a fixed brush chosen by the button's Tag, then
' closes the dialog with a true result so the caller can read PenColor.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class WinPenColor

    ''' <summary>
    ''' 選択された色
    ''' </summary>
    Public Property PenColor As SolidColorBrush

    Private Sub Cmd_Click(sender As Object, e As RoutedEventArgs) Handles Cmd1.Click,
        Cmd2.Click,
        Cmd3.Click,
        Cmd4.Click
        ' Tag is compared with the numbers 1 to 4; any other Tag leaves PenColor unchanged, but
        ' the dialog still closes with a true result.
        Select Case DirectCast(sender, Button).Tag
            Case 1
                PenColor = Brushes.Black
            Case 2
                PenColor = Brushes.Red
            Case 3
                PenColor = Brushes.Blue
            Case 4
                PenColor = Brushes.Yellow
        End Select
        Me.DialogResult = True
    End Sub

    Private Sub WinPenColor_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

    End Sub
End Class
