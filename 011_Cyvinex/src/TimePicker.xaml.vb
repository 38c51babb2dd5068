' A modal WPF window for entering a time as four digits (hour tens, hour units, minute tens,
' minute units) held in the DataContext of t1 to t4. Digit buttons and number keys write into the
' current slot and move the cursor forward, wrapping from t4 to t1, while backspace moves it back.
' Each slot's Tag is "1" for the active slot and "0" otherwise. The caller may preset Time, and
' after DialogResult is True reads it back as "HH:mm", or as empty after Clear.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Public Class TimePicker
    Inherits System.Windows.Window
    ''' <summary>
    ''' The slot that takes the next digit; it stays Nothing until Loaded first calls NextT, which
    ''' sets it to t1.
    ''' </summary>
    Dim NowT As Button
    ''' <summary>
    ''' On load this accepts "HHmm" or "HH:mm"; any other length leaves the slots unset.
    ''' </summary>
    Public Property Time As String = ""
    Private Sub B_Click(sender As Object, e As RoutedEventArgs) Handles B0.Click, B1.Click, B2.Click, B3.Click, B4.Click, B5.Click, B6.Click, B7.Click, B8.Click, B9.Click
        ' The digit comes from the clicked button's Tag, so each digit button's Tag must hold its
        ' digit as text.
        NowT.DataContext = CType(sender, Button).Tag
        NextT()
    End Sub
    ''' <summary>
    ''' Advances the cursor: Nothing goes to t1, then t1 to t2, t2 to t3, t3 to t4, and t4 wraps
    ''' back to t1.
    ''' </summary>
    Private Sub NextT()
        If NowT Is Nothing Then
            NowT = t1
            t1.Tag = "1"
            t2.Tag = "0"
            t3.Tag = "0"
            t4.Tag = "0"
        ElseIf NowT Is t1 Then
            NowT = t2
            t1.Tag = "0"
            t2.Tag = "1"
            t3.Tag = "0"
            t4.Tag = "0"
        ElseIf NowT Is t2 Then
            NowT = t3
            t1.Tag = "0"
            t2.Tag = "0"
            t3.Tag = "1"
            t4.Tag = "0"
        ElseIf NowT Is t3 Then
            NowT = t4
            t1.Tag = "0"
            t2.Tag = "0"
            t3.Tag = "0"
            t4.Tag = "1"

        ElseIf NowT Is t4 Then
            NowT = t1
            t1.Tag = "1"
            t2.Tag = "0"
            t3.Tag = "0"
            t4.Tag = "0"
        End If
        NowT.Focus()
    End Sub
    ''' <summary>
    ''' Moves the cursor back one slot but stops at t1 instead of wrapping; the digit already in a
    ''' slot is left unchanged.
    ''' </summary>
    Private Sub PrevT()
        If NowT Is Nothing Then
            NowT = t1
            t1.Tag = "1"
            t2.Tag = "0"
            t3.Tag = "0"
            t4.Tag = "0"
        ElseIf NowT Is t1 Then
            NowT = t1
            t1.Tag = "1"
            t2.Tag = "0"
            t3.Tag = "0"
            t4.Tag = "0"
        ElseIf NowT Is t2 Then
            NowT = t1
            t1.Tag = "1"
            t2.Tag = "0"
            t3.Tag = "0"
            t4.Tag = "0"
        ElseIf NowT Is t3 Then
            NowT = t2
            t1.Tag = "0"
            t2.Tag = "1"
            t3.Tag = "0"
            t4.Tag = "0"
        ElseIf NowT Is t4 Then
            NowT = t3
            t1.Tag = "0"
            t2.Tag = "0"
            t3.Tag = "1"
            t4.Tag = "0"
        End If
        NowT.Focus()
    End Sub

    Private Sub TimePicker_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' For example, "0930" becomes "09:30", and positions 0, 1, 3 and 4 then skip the colon to
        ' give 0, 9, 3, 0.
        If Time.Length = 4 Then
            Time = Time.Substring(0, 2) & ":" & Time.Substring(2, 2)
        End If
        If Time.Length = 5 Then
            t1.DataContext = Time.Substring(0, 1)
            t2.DataContext = Time.Substring(1, 1)
            t3.DataContext = Time.Substring(3, 1)
            t4.DataContext = Time.Substring(4, 1)
        End If
        NextT()
    End Sub

    ''' <summary>
    ''' Runs for keys that the preview handler leaves unhandled; each one only advances the cursor.
    ''' </summary>
    Private Sub T_KeyDown(sender As Object, e As KeyEventArgs) Handles t1.KeyDown, t2.KeyDown, t3.KeyDown, t4.KeyDown
        NextT()
    End Sub

    Private Sub CmdNow_Click(sender As Object, e As RoutedEventArgs) Handles CmdNow.Click
        Dim n As DateTime = Now
        ' Fills all four slots from the clock, so 14:07 gives 1, 4, 0, 7; the cursor does not
        ' move.
        t1.DataContext = n.ToString("HH").Substring(0, 1)
        t2.DataContext = n.ToString("HH").Substring(1, 1)
        t3.DataContext = n.ToString("mm").Substring(0, 1)
        t4.DataContext = n.ToString("mm").Substring(1, 1)
    End Sub

    Private Sub CmdBS_Click(sender As Object, e As RoutedEventArgs) Handles CmdBS.Click
        PrevT()
    End Sub

    Private Sub CmdEnter_Click(sender As Object, e As RoutedEventArgs) Handles CmdEnter.Click
        ' Does nothing while any slot is empty; a filled value that IsDate rejects, such as 25:70,
        ' shows a message and keeps the dialog open.
        If t1.DataContext <> "" AndAlso t2.DataContext <> "" AndAlso t3.DataContext <> "" AndAlso t4.DataContext <> "" Then
            Time = t1.DataContext & t2.DataContext & ":" & t3.DataContext & t4.DataContext
            If IsDate(Time) Then
                Me.DialogResult = True
            Else
                MessageBox.Show("時間を正しく入力してください。", "", MessageBoxButton.OK, MessageBoxImage.Information)
            End If
        End If
    End Sub

    Private Sub CmdClear_Click(sender As Object, e As RoutedEventArgs) Handles CmdClear.Click
        ' Clear also returns True, so callers must check Time for empty rather than rely on
        ' DialogResult.
        Time = ""
        Me.DialogResult = True
    End Sub

    ''' <summary>
    ''' An invalid but complete time on Enter is swallowed without a message and still advances the
    ''' cursor.
    ''' </summary>
    Private Sub TimePicker_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        Select Case e.Key
            Case Key.D0, Key.NumPad0
                NowT.DataContext = "0"
            Case Key.D1, Key.NumPad1
                NowT.DataContext = "1"
            Case Key.D2, Key.NumPad2
                NowT.DataContext = "2"
            Case Key.D3, Key.NumPad3
                NowT.DataContext = "3"
            Case Key.D4, Key.NumPad4
                NowT.DataContext = "4"
            Case Key.D5, Key.NumPad5
                NowT.DataContext = "5"
            Case Key.D6, Key.NumPad6
                NowT.DataContext = "6"
            Case Key.D7, Key.NumPad7
                NowT.DataContext = "7"
            Case Key.D8, Key.NumPad8
                NowT.DataContext = "8"
            Case Key.D9, Key.NumPad9
                NowT.DataContext = "9"
            Case Key.Enter
                If t1.DataContext <> "" AndAlso t2.DataContext <> "" AndAlso t3.DataContext <> "" AndAlso t4.DataContext <> "" Then
                    Time = t1.DataContext & t2.DataContext & ":" & t3.DataContext & t4.DataContext
                    If IsDate(Time) Then
                        Me.DialogResult = True
                    End If
                Else
                    Exit Sub
                End If
            Case Else
                Exit Sub
        End Select
        ' Reached only for digits and a fully filled Enter; Handled keeps the key from also
        ' reaching the focused slot.
        NextT()
        e.Handled = True
    End Sub
End Class
