' A WPF dialog for choosing a date, offering a calendar control, a Gregorian "yyyy/MM/dd" text box
' (tDate1) and a Japanese-era text box (tDate2) that are kept in step. A valid entry in either box
' updates SelectedDate and the calendar. Enter, OK or a calendar selection closes the dialog with
' DialogResult True. SetTDate2 rebuilds the era text from tDate1, and the caller reads
' SelectedDate after the dialog closes.
Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media

Class Cal2

    Public Property gr As GlobalRegistry
    Public Property BS As BaseSettingInfo

    Public Property SelectedDate As Date
    Public Property BackGroundColor As SolidColorBrush
    Public Property SelectedDateColor As Color = Colors.LightBlue

    ''' <summary>
    ''' Its calendar is switched to JapaneseCalendar in Loaded, so the "gg" and "yy" parts of
    ''' SetTDate2's format give the era name and the era year.
    ''' </summary>
    Dim culture1 As New System.Globalization.CultureInfo("ja-JP", True)

    Private Sub Cal_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        culture1.DateTimeFormat.Calendar = New System.Globalization.JapaneseCalendar()

        ' Comparing with Nothing tests against Date's default value, so an unset SelectedDate
        ' falls back to today.
        If SelectedDate <> Nothing Then
            tDate1.Text = SelectedDate.ToString("yyyy/MM/dd")

        Else
            tDate1.Text = Today.ToString("yyyy/MM/dd")

        End If
        SetTDate2()

        tDate1.Focus()
        tDate1.SelectionStart = 0
    End Sub


    Private Sub CmdOK_Click(sender As Object, e As RoutedEventArgs) Handles CmdOK.Click
        If Cal.SelectedDate <> Nothing Then
            SelectedDate = Cal.SelectedDate
            DialogResult = True
        End If
    End Sub

    Private Sub CmdCancel_Click(sender As Object, e As RoutedEventArgs) Handles CmdCancel.Click
        DialogResult = False
    End Sub

    Public Sub New(DataList As List(Of Date))

        InitializeComponent()

        Cal.ItemDateList = DataList

    End Sub
    Public Sub New()

        InitializeComponent()

    End Sub
    Private Sub Cal_SelectedDateChanged(sender As Object, e As EventArgs) Handles Cal.SelectedDateChanged
        SelectedDate = Cal.SelectedDate
        DialogResult = True
    End Sub

    ''' <summary>
    ''' This handles PreviewKeyUp, so tDate1.Text already includes the key just typed.
    ''' </summary>
    Private Sub tDate1_KeyDown(sender As Object, e As KeyEventArgs) Handles tDate1.PreviewKeyUp
        If IsDate(tDate1.Text) Then
            SelectedDate = CDate(tDate1.Text)
            Cal.SelectedDate = SelectedDate
            If e.Key = Key.Enter Then
                DialogResult = True
            End If

            SetTDate2()
        End If

    End Sub
    Private Sub tDate2_KeyDown(sender As Object, e As KeyEventArgs) Handles tDate2.PreviewKeyDown
        Dim st As String = tDate2.Text
        Dim ima As Boolean = False
        ' SetTDate2 produces 11 characters: a two-character era plus a nine-character part such as
        ' "05年04月01日". Shorter text is left alone, and Substring(2, 9) keeps that nine-character
        ' part while swapping the era.
        If tDate2.Text.Length < 11 Then Return

        If e.Key = Key.R Then '令和
            st = "令和" & tDate2.Text.Substring(2, 9)
            e.Handled = True
            ima = True
        ElseIf e.Key = Key.H Then '平成
            st = "平成" & tDate2.Text.Substring(2, 9)
            e.Handled = True
            ima = True
        ElseIf e.Key = Key.S Then '昭和
            st = "昭和" & tDate2.Text.Substring(2, 9)
            e.Handled = True
            ima = True
        ElseIf e.Key = Key.T Then '大正
            st = "大正" & tDate2.Text.Substring(2, 9)
            e.Handled = True
            ima = True
        ElseIf e.Key = Key.M Then '明治
            st = "明治" & tDate2.Text.Substring(2, 9)
            e.Handled = True
            ima = True
        End If

        ' The swapped text is written back only if IsDate parses it, so an era key that yields an
        ' unparseable date changes nothing.
        If IsDate(st) Then

            tDate2.Text = st
            If ima Then

                tDate2.SelectionStart = 2
            End If
        End If

    End Sub
    Private Sub tDate2_KeyUp(sender As Object, e As KeyEventArgs) Handles tDate2.PreviewKeyUp

        If IsDate(tDate2.Text) Then
            ' tDate1 is re-rendered from the parsed era date, and SelectedDate is then read back
            ' from that normalised text.
            tDate1.Text = CDate(tDate2.Text).ToString("yyyy/MM/dd")
            SelectedDate = CDate(tDate1.Text)
            Cal.SelectedDate = SelectedDate
            If e.Key = Key.Enter Then
                DialogResult = True
            End If

        End If
    End Sub

    Private Sub CmdToday_Click(sender As Object, e As RoutedEventArgs) Handles CmdToday.Click

        tDate1.Text = Today.ToString("yyyy/MM/dd")
        SetTDate2()

        Cal.SelectedDate = Today
    End Sub

    Private Sub SetTDate2()
        If IsDate(tDate1.Text) Then
            Dim wdate As Date = CDate(tDate1.Text)
            ' Dates on or before 1900/1/1 leave the era box blank.
            If wdate > CDate("1900/1/1") Then
                tDate2.Text = wdate.ToString("ggyy年MM月dd日", culture1)
            Else
                tDate2.Text = ""
            End If

        End If
    End Sub

End Class
