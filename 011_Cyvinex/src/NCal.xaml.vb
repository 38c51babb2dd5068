' Renders a month as a seven-column grid of day buttons, running from the Sunday on or before the
' first of the month to the Saturday on or after its last day. Setting SelectedDate or paging
' months updates CurrentMonth and rebuilds the grid through Create. A day click selects that date
' and raises SelectedDateChanged.
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Controls

Partial Public Class NCal

    Private _SelectedDate As Date = Today

    Public Property CurrentMonth As Date
    Public Property SelectedDate As Date
        Set(ByVal value As Date)
            _SelectedDate = value
            CurrentMonth = GetMonth1(_SelectedDate)
            Create()
        End Set
        Get
            Return _SelectedDate
        End Get
    End Property
    Public Property ItemDateList As List(Of Date)
    Public Event SelectedDateChanged As EventHandler
    Public Sub New()
        InitializeComponent()
        CurrentMonth = GetMonth1(SelectedDate)
        Create()
    End Sub

    Public Sub Create()
        Grd2.Children.Clear()
        Dim Wk As Integer = 0
        ' This is the offset of the first cell from the first of the month. A month starting on
        ' Wednesday gives -3, so the grid begins on the Sunday before.
        Dim Sc As Integer = Wk - CInt(CurrentMonth.DayOfWeek)
        ' This is the offset of the last cell: the last day's offset plus the days left until
        ' Saturday. A 30-day month ending on Friday gives 29 + 1 = 30.
        Dim Ec As Integer = 0 + (CurrentMonth.AddMonths(1).AddDays(-1).Day - 1) + ((CInt(CurrentMonth.AddMonths(1).AddDays(-1).DayOfWeek) - 6) * -1)
        Dim iCnt As Integer = 0
        Dim iLine As Integer = 0

        For i As Integer = Sc To Ec


            Dim B As Button = New Button()
            Dim D As Date = CurrentMonth.AddDays(i)
            Grid.SetColumn(B, iCnt)
            Grid.SetRow(B, iLine)
            B.Template = Me.FindResource("DButtonTemplate")
            B.Tag = D.Day.ToString()
            B.DataContext = D
            If D = SelectedDate Then
                B.Foreground = Me.FindResource("SldSelected")
            ElseIf ItemDateList IsNot Nothing AndAlso ItemDateList.Contains(D) Then
                B.Foreground = Me.FindResource("SldData")
            Else
                Select Case D.DayOfWeek
                    Case DayOfWeek.Sunday
                        B.Foreground = Me.FindResource("SldRed")
                    Case DayOfWeek.Saturday
                        B.Foreground = Me.FindResource("SldBlue")
                    Case Else
                        B.Foreground = Me.FindResource("SldBlack")
                End Select
            End If
            ' Dims days of adjacent months. Negative offsets come before the month, and trailing
            ' days wrap to a day number smaller than their offset.
            If i < 0 Or i > D.Day Then
                B.Opacity = 0.5
            End If
            AddHandler B.Click, AddressOf B_Click
            Grd2.Children.Add(B)

            iCnt += 1

            If iCnt = 7 Then
                iCnt = 0
                iLine += 1
            End If
        Next
        tYM.Text = CurrentMonth.ToString("yyyy年MM月")
    End Sub

    Public Function GetMonth1(ByVal d As Date) As DateTime

        Return New DateTime(d.Year, d.Month, 1)

    End Function
    Private Sub CmdN_Click(sender As Object, e As RoutedEventArgs) Handles CmdN.Click
        CurrentMonth = CurrentMonth.AddMonths(1)
        Create()

    End Sub

    Private Sub CmdP_Click(sender As Object, e As RoutedEventArgs) Handles CmdP.Click
        CurrentMonth = CurrentMonth.AddMonths(-1)
        Create()
    End Sub

    Private Sub B_Click(sender As Object, e As RoutedEventArgs)


        ' Clicking a dimmed adjacent-month day also switches the view to that month, because the
        ' setter resets CurrentMonth before redrawing.
        SelectedDate = DirectCast(CType(sender, Button).DataContext, Date)

        RaiseEvent SelectedDateChanged(Me, New EventArgs())

    End Sub
End Class
