' Runs a dialog with four date slots. Slot n is stored in SelectedDate(n-1) and mirrored in the
' Tag of button CmdMn. A CmdM button moves DefDate into its slot after Clear removes it from the
' other slots. A CmdS button picks a date from KL through WinDateSelect. A CmdC button empties its
' slot, and OK or Cancel sets DialogResult.
Imports System.Windows

Public Class WinPrintDateSelect4
    ''' <summary>
    ''' The upper bound of 4 gives five elements, but only indexes 0 to 3 are written here; the zero
    ''' DateTime #12:00:00 AM# marks an empty slot.
    ''' </summary>
    Public SelectedDate(4) As DateTime
    ''' <summary>
    ''' Must be assigned before any CmdS button is clicked, because the picker loop enumerates it
    ''' with no null check.
    ''' </summary>
    Public KL As List(Of DateTime)
    Public DefDate As DateTime

    ''' <summary>
    ''' Unlike CmdM_Click, this does not clear other slots that already hold DefDate.
    ''' </summary>
    Public Sub SetDef1()
        SelectedDate(0) = DefDate
        CmdM1.Tag = DefDate.ToString("yyyy/MM/dd")
    End Sub

    Private Sub CmdClose_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdClose.Click
        Me.Close()
    End Sub

    Private Sub CmdC_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdC3.Click, CmdC2.Click, CmdC1.Click, CmdC4.Click
        Dim Cmd As Controls.Button = sender
        Select Case Cmd.Name
            Case "CmdC1"
                ' An empty slot pairs the zero DateTime with the slot's number as Tag, the same
                ' state that Clear restores.
                SelectedDate(0) = #12:00:00 AM#
                CmdM1.Tag = "1"

            Case "CmdC2"
                SelectedDate(1) = #12:00:00 AM#
                CmdM2.Tag = "2"

            Case "CmdC3"
                SelectedDate(2) = #12:00:00 AM#
                CmdM3.Tag = "3"

            Case "CmdC4"
                SelectedDate(3) = #12:00:00 AM#
                CmdM4.Tag = "4"
        End Select

    End Sub

    Private Sub CmdOK_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdOK.Click
        Me.DialogResult = True
    End Sub

    Private Sub WinPrintDateSelect_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

    End Sub


    Private Sub CmdCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdCancel.Click
        Me.DialogResult = False
    End Sub

    Private Sub CmdM_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdM1.Click, CmdM4.Click, CmdM3.Click, CmdM2.Click
        Clear()
        Dim Cmd As Controls.Button = sender

        ' When DefDate is zero, Clear only reset slots that were already empty, so the click
        ' changes nothing.
        If DefDate <> #12:00:00 AM# Then
            Select Case Cmd.Name
                Case "CmdM1"
                    SelectedDate(0) = DefDate
                    Cmd.Tag = DefDate.ToString("yyyy/MM/dd")

                Case "CmdM2"
                    SelectedDate(1) = DefDate
                    Cmd.Tag = DefDate.ToString("yyyy/MM/dd")

                Case "CmdM3"
                    SelectedDate(2) = DefDate
                    Cmd.Tag = DefDate.ToString("yyyy/MM/dd")

                Case "CmdM4"
                    SelectedDate(3) = DefDate
                    Cmd.Tag = DefDate.ToString("yyyy/MM/dd")

            End Select
        End If

    End Sub

    ''' <summary>
    ''' Resets each slot equal to DefDate, so afterwards DefDate ends up in the clicked slot alone;
    ''' a date picked through CmdS that happens to equal DefDate is reset as well.
    ''' </summary>
    Private Sub Clear()
        If SelectedDate(0) = DefDate Then
            SelectedDate(0) = #12:00:00 AM#
            CmdM1.Tag = "1"
        End If
        If SelectedDate(1) = DefDate Then
            SelectedDate(1) = #12:00:00 AM#
            CmdM2.Tag = "2"
        End If
        If SelectedDate(2) = DefDate Then
            SelectedDate(2) = #12:00:00 AM#
            CmdM3.Tag = "3"
        End If
        If SelectedDate(3) = DefDate Then
            SelectedDate(3) = #12:00:00 AM#
            CmdM4.Tag = "4"
        End If
    End Sub

    Private Sub CmdS1_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdS4.Click, CmdS3.Click, CmdS2.Click, CmdS1.Click
        Dim Cmd As Controls.Button = sender
        Dim KK As New WinDateSelect
        KK.Owner = Me

        For Each D As DateTime In KL
            ' The picker receives the dates of KL in list order.
            KK.Add(D)
        Next

        If KK.ShowDialog = True Then

            Select Case Cmd.Name
                Case "CmdS1"
                    SelectedDate(0) = KK.SelectedDate
                    ' Tag receives the DateTime value itself, not the yyyy/MM/dd text the other
                    ' handlers store.
                    CmdM1.Tag = KK.SelectedDate

                Case "CmdS2"
                    SelectedDate(1) = KK.SelectedDate
                    CmdM2.Tag = KK.SelectedDate

                Case "CmdS3"
                    SelectedDate(2) = KK.SelectedDate
                    CmdM3.Tag = KK.SelectedDate

                Case "CmdS4"
                    SelectedDate(3) = KK.SelectedDate
                    CmdM4.Tag = KK.SelectedDate

            End Select

        End If

    End Sub

End Class
