' Two-digit number entry dialog. Digit, backspace and clear buttons edit the text box tValue.
' Enter, by button or key, converts the text into Value and closes the window with a True dialog
' result, and the caller then reads Value.
Imports System.Windows
Imports System.Windows.Controls

Public Class ValueNumPad

    Private _gr As GlobalRegistry
    Public Property gr As GlobalRegistry
        Get
            Return _gr
        End Get
        Set(value As GlobalRegistry)
            _gr = value
        End Set
    End Property

    Private _BS As BaseSettingInfo
    Public Property BS As BaseSettingInfo
        Get
            Return _BS
        End Get
        Set(value As BaseSettingInfo)
            _BS = value
        End Set
    End Property

    Private _Value As Integer = 0
    Public Property Value As Integer
        Get
            Return _Value
        End Get
        Set(value As Integer)
            _Value = value
        End Set
    End Property

    Private Sub B_Click(sender As Object, e As RoutedEventArgs) Handles B1.Click, B2.Click, B3.Click,
        B4.Click, B5.Click, B6.Click, B7.Click, B8.Click, B9.Click, B0.Click
        ' Input is capped at two characters, so values run from 0 to 99. For example, 7 then 3
        ' gives 73, and a third digit is ignored.
        If tValue.Text.Length < 2 Then tValue.Text &= DirectCast(sender, Button).Tag
    End Sub

    Private Sub BS_Click(sender As Object, e As RoutedEventArgs) Handles CmdBS.Click
        ' Empty text returns early, because Substring would otherwise get a length of -1.
        If tValue.Text = "" Then Exit Sub
        If tValue.Text.Length = 1 Then
            tValue.Text = ""
        Else
            tValue.Text = tValue.Text.Substring(0, tValue.Text.Length - 1)
        End If
    End Sub

    Private Sub BE_Click(sender As Object, e As RoutedEventArgs) Handles CmdEnter.Click
        If IsNumeric(tValue.Text) Then
            Value = CType(tValue.Text, Integer)
            ' Value is stored before DialogResult is set, since setting it closes the dialog.
            Me.DialogResult = True
        End If
    End Sub

    Private Sub NumPad_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Input.Key.Enter Then
            If IsNumeric(tValue.Text) Then
                Value = CType(tValue.Text, Integer)
                Me.DialogResult = True
            End If
        ElseIf e.Key = Input.Key.Delete Then
            ' The Delete key clears all the text, while backspace removes only one character.
            tValue.Text = ""
        End If
    End Sub

    Private Sub NumPad_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        tValue.Focus()
    End Sub

    Private Sub CmdClear_Click(sender As Object, e As RoutedEventArgs) Handles CmdClear.Click
        tValue.Text = ""
        tValue.Focus()
    End Sub

End Class
