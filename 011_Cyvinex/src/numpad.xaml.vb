' A dialog for finding a KanjyaItem by number. The number is built in tKarute from digit buttons
' or typed directly, then looked up through gr.GetKanjya. A result with a non-empty KanjyaMei
' closes the dialog with DialogResult True, so the caller can read Kanjya. The Kana button instead
' opens a second dialog with the same gr and BS and takes its result.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports BaseSetting

Public Class WinNumPad

    Public Property gr As GlobalRegistry
    Public Property BS As BaseSettingInfo

    Public Property Kanjya As KanjyaItem

    ''' <summary>
    ''' The button's Tag is appended as text, so each Tag must hold its digit. Typing hides any
    ''' earlier not-found label.
    ''' </summary>
    Private Sub B_Click(sender As Object, e As RoutedEventArgs) Handles B7.Click, B4.Click, B1.Click, B8.Click, B5.Click, B2.Click, B9.Click, B6.Click, B3.Click, B0.Click
        tKarute.Text &= CType(sender, Button).Tag
        LblError.Visibility = Windows.Visibility.Hidden
    End Sub

    Private Sub BS_Click(sender As Object, e As RoutedEventArgs) Handles CmdBS.Click
        If tKarute.Text <> "" Then
            If tKarute.Text.Length = 1 Then
                tKarute.Text = ""
            Else
                tKarute.Text = tKarute.Text.Substring(0, tKarute.Text.Length - 1)
                LblError.Visibility = Windows.Visibility.Hidden
            End If
        End If
    End Sub

    Private Sub BE_Click(sender As Object, e As RoutedEventArgs) Handles CmdEnter.Click
        Search()
    End Sub

    Private Sub Search()
        If tKarute.Text <> "" Then
            If IsNumeric(tKarute.Text) Then
                _Kanjya = gr.GetKanjya(tKarute.Text, False)
                ' A lookup error is only shown; the result is still checked, so an empty KanjyaMei
                ' also reveals LblError.
                If gr.LastError <> "" Then MessageBox.Show(gr.LastError)
                If _Kanjya.KanjyaMei <> "" Then
                    Me.DialogResult = True
                Else
                    LblError.Visibility = Windows.Visibility.Visible
                End If
            Else
                MessageBox.Show("カルテ番号は数字検索です", "", MessageBoxButton.OK)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Delete clears the whole entry, while CmdBS removes one character.
    ''' </summary>
    Private Sub NumPad_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Enter Then
            Search()
        ElseIf e.Key = Key.Delete Then
            tKarute.Text = ""
        End If
    End Sub

    Private Sub NumPad_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        tKarute.Focus()
    End Sub

    Private Sub CmdKana_Click(sender As Object, e As RoutedEventArgs) Handles CmdKana.Click
        Dim k As New Kana
        k.Owner = Me.Owner
        k.BS = BS
        k.gr = gr
        ' The Kana result is accepted without checking KanjyaMei.
        If k.ShowDialog Then
            _Kanjya = k.Kanjya
            Me.DialogResult = True
        End If
    End Sub

    Private Sub CmdClear_Click(sender As Object, e As RoutedEventArgs) Handles CmdClear.Click
        tKarute.Text = ""
        tKarute.Focus()
    End Sub
End Class
