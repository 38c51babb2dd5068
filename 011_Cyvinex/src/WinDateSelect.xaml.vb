Imports System.Windows
Imports System.Windows.Controls

Public Class WinDateSelect
    ''' <summary>
    ''' Dates to offer, filled through Add before the window loads; duplicates are allowed because
    ''' MakeList removes them.
    ''' </summary>
    Public DateList As New List(Of Date)
    Private _SelectedDate As String
    ''' <summary>
    ''' 選択した日付
    ''' </summary>
    Public Property SelectedDate() As String
        Get
            Return _SelectedDate
        End Get
        Set(ByVal value As String)
            _SelectedDate = value
        End Set
    End Property
    ''' <summary>
    ''' 処理日を追加
    ''' </summary>
    Public Sub Add(ByVal Shinryobi As Date)
        DateList.Add(Shinryobi)
    End Sub
    ''' <summary>
    ''' リストの作成
    ''' </summary>
    Private Sub MakeList(Optional y As String = "")
        ' Clear the old buttons so that switching years replaces the list instead of adding to it.
        IL.Children.Clear()
        Dim DL
        If y = "" Then
            ' Each distinct date appears once, newest first.
            DL = (From c In DateList Select c).Distinct.OrderByDescending(Function(c) c)
        Else
            ' The year text from the combo box sets the range, so "2023" filters from 2023/1/1
            ' through 2023/12/31.
            Dim s = CDate(y & "/1" & "/1")
            Dim e = CDate(y & "/12" & "/31")
            DL = (From c In DateList Where c >= s And c <= e Select c).Distinct.OrderByDescending(Function(c) c)
        End If

        For Each dt As Date In DL
            Dim B As New Button
            B.FocusVisualStyle = Nothing
            ' The Tag holds the date text that Button_Click reads back when this button is
            ' pressed.
            B.Tag = dt.ToString("yyyy/MM/dd")
            B.Template = Me.FindResource("ButtonTemplate")
            B.Height = 50
            B.Width = 150
            Dim tb As New TextBlock
            tb.VerticalAlignment = VerticalAlignment.Center
            tb.HorizontalAlignment = HorizontalAlignment.Center
            tb.FontFamily = New Media.FontFamily("Meiryo")
            tb.Foreground = Media.Brushes.White
            tb.Text = dt.ToString("yyyy/MM/dd")
            B.Content = tb
            B.Margin = New Thickness(10, 10, 0, 0)

            AddHandler B.Click, AddressOf Button_Click
            IL.Children.Add(B)
        Next
    End Sub
    ''' <summary>
    ''' ローデット
    ''' </summary>
    Private Sub WinDateSelect_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded

        ' Sorting ascending puts the years into the combo box oldest first, because Distinct keeps
        ' the order in which each year first appears.
        DateList.Sort()

        Dim lst = New List(Of String)

        For Each dt In DateList
            lst.Add(dt.ToString("yyyy"))
        Next
        Dim YearList As IEnumerable(Of String) = lst.Distinct

        Cmb.Items.Add("全て表示")
        For Each y In YearList
            Cmb.Items.Add(y)
        Next
        ' Setting the index raises SelectionChanged, which builds the first full list, so Loaded
        ' does not call MakeList itself.
        Cmb.SelectedIndex = 0
    End Sub
    ''' <summary>
    ''' 選択した場合の処理
    ''' </summary>
    Private Sub Button_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim _date As Date = CType(sender, Button).Tag
        ' The caller reads SelectedDate after the dialog returns True.
        Me.SelectedDate = _date

        Me.DialogResult = True
        Me.Close()
    End Sub
    ''' <summary>
    ''' キャンセル
    ''' </summary>
    Private Sub CmdCancel_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles CmdCancel.Click
        Me.DialogResult = False
        Me.Close()
    End Sub

    Private Sub Cmb_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles Cmb.SelectionChanged
        ' Index 0 is the show-all entry, and -1 (no selection) also shows every date.
        If Cmb.SelectedIndex = 0 Then
            MakeList()
        ElseIf Cmb.SelectedIndex > -1 Then

            MakeList(Cmb.SelectedItem)
        Else
            MakeList()
        End If
    End Sub
End Class
