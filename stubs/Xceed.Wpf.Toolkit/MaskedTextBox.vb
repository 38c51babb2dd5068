' Stand-in for the Xceed WPF Toolkit's MaskedTextBox (not served by any registry): a TextBox that
' keeps its text in the shape of Mask. "0" takes a digit, "&" any character, other mask
' characters are literals; typing overwrites the next input place.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://schemas.xceed.com/wpf/xaml/toolkit", "Xceed.Wpf.Toolkit")>

Public Class MaskedTextBox
    Inherits TextBox

    Public Property Mask As String = ""

    Protected Overrides Sub OnPreviewTextInput(e As TextCompositionEventArgs)
        If Mask = "" OrElse e.Text = "" Then
            MyBase.OnPreviewTextInput(e)
            Return
        End If
        e.Handled = True
        Dim pos = SelectionStart
        Dim chars = Text.PadRight(Mask.Length).ToCharArray()
        ReDim Preserve chars(Mask.Length - 1)
        For Each ch As Char In e.Text
            Do While pos < Mask.Length AndAlso Mask(pos) <> "0"c AndAlso Mask(pos) <> "&"c
                chars(pos) = Mask(pos)
                pos += 1
            Loop
            If pos >= Mask.Length Then Exit For
            If Mask(pos) = "0"c AndAlso Not Char.IsDigit(ch) Then Exit For
            chars(pos) = ch
            pos += 1
        Next
        Text = New String(chars).TrimEnd()
        SelectionStart = Math.Min(pos, Text.Length)
    End Sub
End Class
