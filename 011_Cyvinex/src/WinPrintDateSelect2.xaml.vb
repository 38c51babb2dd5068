' Lets the user fill two date slots, SelectedDate(0) and (1), each with either DefDate or a date
' picked in a WinDateSelect dialog listing the dates in KL. The Tag of CmdM1 or CmdM2 mirrors its
' slot's value, or "1"/"2" when the slot is cleared. Callers set DefDate and KL before showing the
' window, and read SelectedDate after it closes.
Imports System.Windows
Imports System.Windows.Controls
Public Class WinPrintDateSelect2
    ''' <summary>
    ''' Holds five elements, but only indices 0 and 1 are used; a Nothing DateTime equals
    ''' DateTime.MinValue, which marks an empty slot.
    ''' </summary>
    Public SelectedDate(4) As DateTime
    Public KL As List(Of DateTime)
    Public DefDate As DateTime

    Public Sub SetDef1()
        SelectedDate(0) = DefDate
        CmdM1.Tag = DefDate.ToString("yyyy/MM/dd")
    End Sub
    Private Sub CmdClose_Click(sender As Object, e As RoutedEventArgs) Handles CmdClose.Click
        Me.Close()
    End Sub

    Private Sub CmdC_Click(sender As Object, e As RoutedEventArgs) Handles CmdC2.Click, CmdC1.Click
        Select Case DirectCast(sender, Button).Name
            Case "CmdC1"
                SelectedDate(0) = Nothing
                CmdM1.Tag = "1"
            Case "CmdC2"
                SelectedDate(1) = Nothing
                CmdM2.Tag = "2"
        End Select

    End Sub

    Private Sub CmdOK_Click(sender As Object, e As RoutedEventArgs) Handles CmdOK.Click
        DialogResult = True
    End Sub

    Private Sub WinPrintDateSelect_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Fills slot 0 with DefDate on load only when the caller left it empty and a default
        ' exists.
        If SelectedDate(0) = Nothing AndAlso DefDate <> Nothing Then
            SetDef1()
        End If
    End Sub

    Private Sub CmdCancel_Click(sender As Object, e As RoutedEventArgs) Handles CmdCancel.Click
        DialogResult = False
    End Sub

    Private Sub CmdM_Click(sender As Object, e As RoutedEventArgs) Handles CmdM2.Click, CmdM1.Click
        ' Clear runs first, so the default moves between slots: with slot 0 holding DefDate,
        ' clicking CmdM2 empties slot 0 and fills slot 1.
        Clear()
        Dim b As Button = sender
        If DefDate = Nothing Then
            Exit Sub
        End If
        Select Case b.Name
            Case "CmdM1"
                SelectedDate(0) = DefDate
                b.Tag = DefDate.ToString("yyyy/MM/dd")
            Case "CmdM2"
                SelectedDate(1) = DefDate
                b.Tag = DefDate.ToString("yyyy/MM/dd")
        End Select
    End Sub

    Private Sub Clear()
        ' Only a slot equal to DefDate is reset, so a different date picked through CmdS1/CmdS2
        ' stays.
        If SelectedDate(0) = DefDate Then
            SelectedDate(0) = Nothing
            CmdM1.Tag = "1"
        End If
        If SelectedDate(1) = DefDate Then
            SelectedDate(1) = Nothing
            CmdM2.Tag = "2"
        End If
    End Sub

    Private Sub CmdS1_Click(sender As Object, e As RoutedEventArgs) Handles CmdS1.Click, CmdS2.Click
        Dim B As Button = sender
        Dim win As New WinDateSelect
        win.Owner = Me
        ' KL must be set beforehand, because iterating a Nothing list throws.
        For Each d As Date In KL
            win.Add(d)
        Next
        Dim hv = win.ShowDialog
        ' ShowDialog returns a nullable Boolean, so cancelling leaves both slots unchanged.
        If hv = True Then
            Select Case B.Name
                Case "CmdS1"
                    SelectedDate(0) = win.SelectedDate
                    CmdM1.Tag = (win.SelectedDate)
                Case "CmdS2"
                    SelectedDate(1) = win.SelectedDate
                    CmdM2.Tag = win.SelectedDate
            End Select
            
        End If


    End Sub
End Class
