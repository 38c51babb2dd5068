' Font-size picker dialog: the caller presets ReturnFontSize, Loaded highlights the matching
' button, and clicking any size button stores its Tag in ReturnFontSize and closes with a True
' result.
Imports System.Windows
Imports System.Windows.Controls

Public Class WinFont
    Public Property ReturnFontSize As Integer


    Private Sub Cmd_Click(sender As Object, e As RoutedEventArgs) Handles Cmd4.Click, Cmd6.Click, Cmd8.Click, Cmd10.Click, Cmd12.Click, Cmd16.Click,
        Cmd18.Click, Cmd20.Click, Cmd30.Click, Cmd40.Click
        ReturnFontSize = CType(sender, Controls.Button).Tag
        DialogResult = True
    End Sub

    Private Sub WinFont_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Buttons are named Cmd plus their size, so a preset of 12 highlights Cmd12 and an
        ' unlisted size highlights none.
        Dim witchBtn As String = "Cmd" & ReturnFontSize.ToString

        For Each li In MainGrd.Children
            If TypeOf li Is Button Then
                Dim btn As Button = CType(li, Button)
                If btn.Name = witchBtn Then
                    CType(btn.Content, Grid).Background = Me.FindResource("BG")
                    Exit For
                End If
            End If
        Next
    End Sub
End Class
