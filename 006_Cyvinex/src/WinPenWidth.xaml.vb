' Lets the user pick a pen width from ten buttons whose Tag holds the width. A PenWidth set before
' showing marks the matching button on load, and a click replaces it with the clicked button's Tag
' and closes with a true result.
Imports System.Windows
Imports System.Windows.Controls

Public Class WinPenWidth
    ''' <summary>
    ''' 選択された幅
    ''' </summary>
    Public Property PenWidth As Integer

    Private Sub Cmd_Click(sender As Object, e As RoutedEventArgs) Handles Cmd1.Click,
        Cmd2.Click,
        Cmd3.Click,
        Cmd4.Click,
        Cmd5.Click,
        Cmd6.Click,
        Cmd7.Click,
        Cmd8.Click,
        Cmd9.Click,
        Cmd10.Click
        PenWidth = DirectCast(sender, Button).Tag
        Me.DialogResult = True
    End Sub

    Private Sub WinPenWidth_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        For Each c In MainGrd.Children
            If TypeOf c Is Button Then
                Dim b As Button = c
                ' Only the first direct child button whose Tag equals PenWidth gets the BG
                ' resource as its Grid content's background.
                If b.Tag = PenWidth Then
                    DirectCast(b.Content, Grid).Background = Me.FindResource("BG")
                    Exit For
                End If
            End If
        Next
    End Sub
End Class
