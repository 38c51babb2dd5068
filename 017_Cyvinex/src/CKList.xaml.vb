' Builds and drives a list control of rows, each made from one CKSubItem. Add lays out a bordered
' two-row grid for each row: a name, then either a total text box or a choice combo box, and for
' Kbn 1 or 3 a block of 32 numbered toggle buttons. Each button's Tag is an index into the row's S
' array and SButton array, and its TextBlock's Tag points back to the row. The click, drag, SetHa,
' HaUpdate and Clear paths all find their state that way. Marking a button changes S, restyles the
' button text and adds or subtracts HyojyunKaisu in the row's total box, and every edit sets
' MWindow.DataChange.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Windows.Shapes

Public Class CKList

    Inherits UserControl

    ''' <summary>
    ''' One row of the list. Item is its data and MainBorder its visual root placed in CKL. tGokei
    ''' is the total box and Cmb is the combo box or Nothing. Add fills only Index, Item,
    ''' MainBorder, tGokei, Cmb and SButton.
    ''' </summary>
    Public Class CKListItem
        Public Property Owner As CKList
        Public Property ID As Integer
        Public Property Item As CKSubItem
        Public Property MainBorder As Border
        Public Property Index As Integer
        Public Property tMeisyo As TextBox
        Public Property tSuryo As TextBox
        Public Property tBiko As TextBox
        Public Property tGokei As TextBox

        Public Property Cmb As ComboBox
        ''' <summary>
        ''' Indexed by Mode * 10 + button number, so slots 11–18, 21–28, 31–38 and 41–48 are used.
        ''' Other slots stay Nothing, as do all slots of rows without buttons.
        ''' </summary>
        Public SButton(50) As Button

    End Class

    Public Property MWindow As MainWindow
    Public Property SelectedItem As New CKListItem
    Public Property SelectedBorderColor As SolidColorBrush = Brushes.Orange
    Public Property BorderColor As SolidColorBrush = Brushes.Black

    ''' <summary>
    ''' Kept in the same order as CKL.Children; SetHa looks rows up by this position.
    ''' </summary>
    Public Property Items As New List(Of CKListItem)
    ''' <summary>Set in MainWindow.xaml; no handler of the list takes a drop.</summary>
    Public Property AcceptDrop As Boolean

    Private Sub Item_PreviewMouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

    End Sub

    ''' <summary>
    ''' Appends one row for SubItem to Items and to CKL. The order of calls decides each row's
    ''' stripe colour and the Index it stores.
    ''' </summary>
    Public Sub Add(ByVal SubItem As CKSubItem)
        Dim i As Integer = Items.Count
        Dim NewItem As New CKListItem
        Dim G As New Grid
        Dim GBor As New Border
        NewItem.Index = i
        NewItem.Item = SubItem

        GBor.BorderThickness = New Thickness(1, 0, 1, 1)
        GBor.BorderBrush = FindResource("BorderColor")

        Dim Brush As SolidColorBrush
        ' Stripes by the child count before this row is added: the first row (count 0) gets BK1,
        ' the second BK2, the third BK1 again.
        If CKL.Children.Count Mod 2 = 1 Then
            Brush = FindResource("BK2")
        Else
            Brush = FindResource("BK1")
        End If

        GBor.Background = Brush
        GBor.Child = G
        GBor.Tag = NewItem

        AddHandler G.PreviewMouseLeftButtonUp, AddressOf Item_PreviewMouseLeftButtonUp

        Dim r1 As New RowDefinition
        Dim r2 As New RowDefinition
        r1.Height = New GridLength(20)
        r2.Height = New GridLength(20)
        G.RowDefinitions.Add(r1)
        G.RowDefinitions.Add(r2)

        Dim c1 As New ColumnDefinition
        Dim c2 As New ColumnDefinition
        Dim c3 As New ColumnDefinition
        Dim c4 As New ColumnDefinition
        Dim c5 As New ColumnDefinition
        Dim c6 As New ColumnDefinition
        c1.Width = New GridLength(200)
        c3.Width = New GridLength(50)
        c4.Width = New GridLength(30)
        c5.Width = New GridLength(130)
        c6.Width = New GridLength(130)


        ' The grid ends up with five columns indexed 0 to 4 in this order: name (200), entry (50),
        ' Meisyo3 text (30), then the two button-panel columns (130 each).
        G.ColumnDefinitions.Add(c1)
        G.ColumnDefinitions.Add(c3)
        G.ColumnDefinitions.Add(c4)
        G.ColumnDefinitions.Add(c5)
        G.ColumnDefinitions.Add(c6)

        Dim tMeisyo As New TextBlock
        Grid.SetRow(tMeisyo, 0)
        Grid.SetColumn(tMeisyo, 0)
        Grid.SetRowSpan(tMeisyo, 2)
        tMeisyo.VerticalAlignment = Windows.VerticalAlignment.Center
        tMeisyo.HorizontalAlignment = Windows.HorizontalAlignment.Left
        tMeisyo.Margin = New Thickness(5, 0, 0, 0)

        tMeisyo.FontFamily = FindResource("GlobalFont")
        tMeisyo.FontSize = 12
        tMeisyo.Foreground = FindResource("TextColor")
        tMeisyo.Text = SubItem.Meisyo
        tMeisyo.VerticalAlignment = Windows.VerticalAlignment.Center
        G.Children.Add(tMeisyo)

        ' The text box is created for every row and becomes tGokei, but only Kbn 1 places it in
        ' the grid.
        Dim tSuryo = New TextBox
        Dim tOmomi = New TextBlock

        Dim cmb As ComboBox = Nothing

        If SubItem.Kbn = 1 Then
            '数量入力の場合
            Grid.SetRow(tSuryo, 0)
            Grid.SetColumn(tSuryo, 1)
            Grid.SetRowSpan(tSuryo, 2)
            tSuryo.VerticalContentAlignment = VerticalAlignment.Center
            tSuryo.HorizontalContentAlignment = HorizontalAlignment.Right
            tSuryo.BorderThickness = New Thickness(0)
            tSuryo.FontFamily = FindResource("GlobalFont")
            tSuryo.FontSize = 14
            tSuryo.Foreground = FindResource("TextColor")
            tSuryo.Background = Brush
            tSuryo.VerticalAlignment = Windows.VerticalAlignment.Center
            tSuryo.Width = 45
            G.Children.Add(tSuryo)

            Grid.SetRow(tOmomi, 0)
            Grid.SetColumn(tOmomi, 2)
            Grid.SetRowSpan(tOmomi, 2)
            tOmomi.VerticalAlignment = Windows.VerticalAlignment.Center
            tOmomi.HorizontalAlignment = Windows.HorizontalAlignment.Left
            tOmomi.Margin = New Thickness(5, 0, 10, 0)

            tOmomi.FontFamily = FindResource("GlobalFont")
            tOmomi.FontSize = 14
            tOmomi.Foreground = FindResource("TextColor")
            tOmomi.VerticalAlignment = Windows.VerticalAlignment.Center
            tOmomi.Text = SubItem.Meisyo3
            G.Children.Add(tOmomi)


        ElseIf SubItem.Kbn = 2 Or SubItem.Kbn = 3 Or SubItem.Kbn = 4 Then
            'コンボボックス
            cmb = New ComboBox

            Grid.SetRow(cmb, 0)
            Grid.SetColumn(cmb, 1)
            Grid.SetRowSpan(cmb, 2)
            Grid.SetColumnSpan(cmb, 2)
            cmb.Margin = New Thickness(5, 0, 10, 0)

            cmb.Style = FindResource("ComboStyle")

            ' Kbn 2 gets four choices, Kbn 3 two and Kbn 4 six.
            If SubItem.Kbn = 2 Then
                cmb.Items.Add("健康")
                cmb.Items.Add("軽度")
                cmb.Items.Add("中等度")
                cmb.Items.Add("重度")
            ElseIf SubItem.Kbn = 3 Then
                cmb.Items.Add("無し")
                cmb.Items.Add("有り")
            Else
                cmb.Items.Add("1ヶ月ごと")
                cmb.Items.Add("2ヶ月ごと")
                cmb.Items.Add("3ヶ月ごと")
                cmb.Items.Add("4ヶ月ごと")
                cmb.Items.Add("5ヶ月ごと")
                cmb.Items.Add("6ヶ月ごと")
            End If
            cmb.Height = 20
            ' Index 0 is selected before the SelectionChanged handler is attached later in Add, so
            ' building a row does not mark the data changed.
            cmb.SelectedIndex = 0

            G.Children.Add(cmb)

        End If

        If SubItem.Kbn = 1 Or SubItem.Kbn = 3 Then

            ' Four panels of eight buttons. Mode 1 sits at the top of column 3 and Mode 2 at the
            ' top of column 4. Mode 3 sits at the bottom of column 4 and Mode 4 at the bottom of
            ' column 3.
            For Mode = 1 To 4

                Dim panel As New StackPanel
                panel.Margin = New Thickness(5, 0, 0, 0)
                panel.Orientation = Orientation.Horizontal

                If Mode = 1 Or Mode = 4 Then
                    Grid.SetColumn(panel, 3)
                Else
                    Grid.SetColumn(panel, 4)
                End If

                If Mode = 1 Or Mode = 2 Then
                    Grid.SetRow(panel, 0)
                    panel.VerticalAlignment = Windows.VerticalAlignment.Bottom
                Else
                    panel.VerticalAlignment = Windows.VerticalAlignment.Top
                    Grid.SetRow(panel, 1)
                End If

                G.Children.Add(panel)

                For j = 1 To 8

                    Dim b = New Button

                    b.FocusVisualStyle = Nothing
                    b.Template = FindResource("BuiButtonTemplate")

                    Dim tb = New TextBlock
                    tb.Tag = NewItem
                    ' For Modes 1 and 4, ReverseNo makes the panel read 8 down to 1 from left to
                    ' right. For example, Mode 4 with j = 1 gives index 48, while Mode 2 with j =
                    ' 1 gives 21. The label follows whatever state SubItem.S already holds for
                    ' that index.
                    tb.Text = SetNo(ReverseNo(Mode, j), SubItem.S(Mode * 10 + ReverseNo(Mode, j)))
                    tb.HorizontalAlignment = HorizontalAlignment.Center
                    tb.VerticalAlignment = Windows.VerticalAlignment.Center
                    tb.TextAlignment = TextAlignment.Center
                    tb.Width = 16

                    panel.Children.Add(b)
                    b.Width = 16
                    b.Height = 19
                    b.Content = tb

                    ' This index is what every handler uses to reach S and SButton.
                    b.Tag = Mode * 10 + ReverseNo(Mode, j)

                    NewItem.SButton(Mode * 10 + ReverseNo(Mode, j)) = b
                    tb.Foreground = FindResource("TextColor2")
                    tb.FontSize = 10
                    NewItem.SButton(Mode * 10 + ReverseNo(Mode, j)) = b

                    AddHandler b.Click, AddressOf Ha_Click
                    AddHandler b.MouseMove, AddressOf Ha_Move

                Next

            Next
        End If

        ' Vertical divider at the right edge of the name column; the thicker one that follows
        ' closes column 2.
        Dim l = New Line
        With l
            .X1 = 0
            .X2 = 0
            .Y1 = 0
            .Y2 = 80
            .VerticalAlignment = Windows.VerticalAlignment.Top
            .HorizontalAlignment = Windows.HorizontalAlignment.Right
            .Stroke = FindResource("BorderColor")
            .StrokeThickness = 1
        End With

        Grid.SetRow(l, 0)
        Grid.SetColumn(l, 0)
        Grid.SetRowSpan(l, 2)

        G.Children.Add(l)

        Dim l2 = New Line
        With l2
            .X1 = 0
            .X2 = 0
            .Y1 = 0
            .Y2 = 80
            .VerticalAlignment = Windows.VerticalAlignment.Top
            .HorizontalAlignment = Windows.HorizontalAlignment.Right
            .Stroke = FindResource("BorderColor")
            .StrokeThickness = 2
        End With

        Grid.SetRow(l2, 0)
        Grid.SetColumn(l2, 2)
        Grid.SetRowSpan(l2, 2)

        G.Children.Add(l2)

        ' Rows with buttons also get a divider between the two panel columns and a rule under the
        ' top panel row across columns 3 and 4.
        If SubItem.Kbn = 1 Or SubItem.Kbn = 3 Then
            Dim l3 = New Line
            With l3
                .X1 = 0
                .X2 = 0
                .Y1 = 0
                .Y2 = 80
                .VerticalAlignment = Windows.VerticalAlignment.Top
                .HorizontalAlignment = Windows.HorizontalAlignment.Left
                .Stroke = FindResource("BorderColor")
                .StrokeThickness = 1
                .Margin = New Thickness(4, 2, 0, 2)

            End With

            Grid.SetRow(l3, 0)
            Grid.SetColumn(l3, 4)
            Grid.SetRowSpan(l3, 2)

            G.Children.Add(l3)


            Dim l4 = New Line
            With l4
                .X1 = 0
                .X2 = 400
                .Y1 = 0
                .Y2 = 0
                .VerticalAlignment = Windows.VerticalAlignment.Bottom
                .HorizontalAlignment = Windows.HorizontalAlignment.Left
                .Stroke = FindResource("BorderColor")
                .StrokeThickness = 1
                .Margin = New Thickness(5, 0, 0, 0)

            End With

            Grid.SetRow(l4, 0)
            Grid.SetColumn(l4, 3)
            Grid.SetColumnSpan(l4, 2)

            G.Children.Add(l4)


        End If

        NewItem.MainBorder = GBor

        ' tGokei is set for every row even when it is not shown. SetHa, the click and drag
        ' handlers and Clear write the running total into it.
        NewItem.tGokei = tSuryo
        NewItem.Cmb = cmb
        ' A typed total or another choice marks the plan changed, as a tooth does.
        AddHandler tSuryo.TextChanged, Sub() MWindow.DataChange = True
        If cmb IsNot Nothing Then AddHandler cmb.SelectionChanged, Sub() MWindow.DataChange = True

        Items.Add(NewItem)

        ' Adding the border to CKL last keeps the child count used for striping in step with
        ' Items.
        CKL.Children.Add(GBor)

    End Sub

    ''' <summary>
    ''' Mirrors 1–8 to 9 − No for Modes 1 and 4, and values outside 1–8 give 0 there. Other modes
    ''' return No unchanged.
    ''' </summary>
    Private Function ReverseNo(ByVal Mode As Integer, ByVal No As Integer) As Integer
        If Mode = 1 Or Mode = 4 Then
            Select Case No
                Case 1
                    Return 8
                Case 2
                    Return 7

                Case 3
                    Return 6

                Case 4
                    Return 5

                Case 5
                    Return 4
                Case 6
                    Return 3
                Case 7
                    Return 2

                Case 8
                    Return 1
                Case Else
                    Return 0
            End Select
        End If
        Return No
    End Function

    ''' <summary>
    ''' Label for button number No. State S = 2 turns numbers 1–5 into the fullwidth letters Ａ–Ｅ, so
    ''' No 3 with S 2 gives Ｃ. Other states and numbers 6–8 give the fullwidth digit, and any No
    ''' outside 1–8 gives an empty string.
    ''' </summary>
    Private Function SetNo(ByVal No As Integer, ByVal S As Integer) As String

        Select Case No
            Case 1
                If S = 2 Then Return "Ａ"
                Return "１"
            Case 2
                If S = 2 Then Return "Ｂ"
                Return "２"
            Case 3
                If S = 2 Then Return "Ｃ"
                Return "３"
            Case 4
                If S = 2 Then Return "Ｄ"
                Return "４"
            Case 5
                If S = 2 Then Return "Ｅ"
                Return "５"
            Case 6
                Return "６"
            Case 7
                Return "７"
            Case 8
                Return "８"
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Resets every button of every row to the unmarked look and to state 0. The total is blanked
    ''' when index 48 is reached, the last index visited for a row, so this happens once for each
    ''' row that has buttons. Rows without buttons keep their S values and their total.
    ''' </summary>
    Public Sub Clear()
        For Each i In Items

            For k = 1 To 4
                For j = 1 To 8
                    Dim b As Button = i.SButton(k * 10 + j)
                    If b IsNot Nothing Then
                        Dim tb As TextBlock = b.Content

                        Dim Item As CKListItem = tb.Tag

                        tb.Foreground = FindResource("TextColor2")
                        tb.FontSize = 10
                        tb.Text = SetNo(j, 0)
                        Item.Item.S(k * 10 + j) = 0
                        If k * 10 + j = 48 Then

                            Item.tGokei.Text = ""

                        End If
                    End If
                Next

            Next
        Next


    End Sub

    ''' <summary>
    ''' Sets state Value on button sNo of the row at position Index in Items. Index must be a valid
    ''' position, and sNo a button index of a row that has buttons. The button is drawn in the
    ''' marked style and labelled from sNo Mod 10; for example, sNo 23 with Value 2 shows Ｃ.
    ''' </summary>
    Public Sub SetHa(ByVal Index As Integer, ByVal sNo As Integer, ByVal Value As Integer)

        Dim i As CKListItem = Items(Index)

        Dim b As Button = i.SButton(sNo)

        Dim tb As TextBlock = b.Content

        Dim Item As CKListItem = tb.Tag

        tb.Foreground = FindResource("TextColor")
        tb.FontSize = 14
        tb.Text = SetNo(sNo Mod 10, Value)
        Dim Prev As Integer = Item.Item.S(sNo)
        Item.Item.S(sNo) = Value


        ' HyojyunKaisu is added only when an unmarked tooth becomes marked.
        If Prev = 0 AndAlso Value <> 0 Then
            If IsNumeric(Item.tGokei.Text) Then
                Item.tGokei.Text += Item.Item.HyojyunKaisu
            Else
                Item.tGokei.Text = Item.Item.HyojyunKaisu
            End If
        End If

        MWindow.DataChange = True

    End Sub

    ''' <summary>
    ''' Cycles the clicked button's state. Numbers 1–5 go 0 → 1 → 2 → 0, and numbers 6–8 go 0 → 1 →
    ''' 0. For example, button 23 goes from a dim ３ to a large ３, then to Ｃ, then back to a dim ３.
    ''' HyojyunKaisu is added on leaving 0 and subtracted on returning to 0, so the 1 → 2 step
    ''' leaves the total alone. Any other stored value falls through, changing nothing except
    ''' DataChange.
    ''' </summary>
    Private Sub Ha_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim b As Button = sender
        Dim tb As TextBlock = b.Content

        Dim Item As CKListItem = tb.Tag

        Dim No As Integer = b.Tag

        Select Case Item.Item.S(No)
            Case 0

                tb.Foreground = FindResource("TextColor")
                tb.FontSize = 14
                Item.Item.S(No) = 1


                ' A blank or non-numeric total is replaced by HyojyunKaisu rather than added to.
                If IsNumeric(Item.tGokei.Text) Then
                    Item.tGokei.Text += Item.Item.HyojyunKaisu
                Else
                    Item.tGokei.Text = Item.Item.HyojyunKaisu
                End If

                ' A zero total is shown as an empty box.
                If Item.tGokei.Text = "0" Then
                    Item.tGokei.Text = ""
                End If
                tb.Text = SetNo(No Mod 10, Item.Item.S(No))

            Case 1

                Dim sNo As Integer = No Mod 10
                If sNo < 6 Then

                    tb.Foreground = FindResource("TextColor")
                    tb.FontSize = 14
                    Item.Item.S(No) = 2

                    tb.Text = SetNo(No Mod 10, Item.Item.S(No))
                Else
                    tb.Foreground = FindResource("TextColor2")
                    tb.FontSize = 10
                    Item.Item.S(No) = 0

                    ' Subtracting is skipped when the total is blank or not numeric, so the box
                    ' stays as it was.
                    If IsNumeric(Item.tGokei.Text) Then
                        Item.tGokei.Text -= Item.Item.HyojyunKaisu
                    End If

                    If Item.tGokei.Text = "0" Then
                        Item.tGokei.Text = ""
                    End If

                    tb.Text = SetNo(No Mod 10, Item.Item.S(No))
                End If

            Case 2
                tb.Foreground = FindResource("TextColor2")
                tb.FontSize = 10
                Item.Item.S(No) = 0

                If IsNumeric(Item.tGokei.Text) Then
                    Item.tGokei.Text -= Item.Item.HyojyunKaisu
                End If

                If Item.tGokei.Text = "0" Then
                    Item.tGokei.Text = ""
                End If

                tb.Text = SetNo(No Mod 10, Item.Item.S(No))
        End Select
        MWindow.DataChange = True

    End Sub

    ''' <summary>
    ''' Redraws button b from its stored S value without changing that value. Mode 0 gives the dim
    ''' small style, and Modes 1 and 2 the large style. Any other Mode leaves the button as it is. A
    ''' Nothing button is ignored, so callers can pass SButton slots of rows without buttons.
    ''' </summary>
    Public Sub HaUpdate(ByVal b As Button, ByVal Mode As Integer)
        If b Is Nothing Then Exit Sub
        Dim tb As TextBlock = b.Content

        Dim Item As CKListItem = tb.Tag

        Dim No As Integer = b.Tag

        Select Case Mode
            Case 0
                tb.Foreground = FindResource("TextColor2")
                tb.FontSize = 10
                tb.Text = SetNo(No Mod 10, Item.Item.S(No))

            Case 1
                tb.Foreground = FindResource("TextColor")
                tb.FontSize = 14
                tb.Text = SetNo(No Mod 10, Item.Item.S(No))

            Case 2
                tb.Foreground = FindResource("TextColor")
                tb.FontSize = 14
                tb.Text = SetNo(No Mod 10, Item.Item.S(No))

        End Select
    End Sub

    ''' <summary>
    ''' Repaints the stripes by each border's current position in CKL, BK1 for even positions and
    ''' BK2 for odd. Each row's text boxes get the same brush.
    ''' </summary>
    Private Sub SetBKColor()

        Dim Brush As SolidColorBrush
        If CKL.Children.Count Mod 2 = 1 Then
            Brush = FindResource("BK2")
        Else
            Brush = FindResource("BK1")
        End If


        Dim i As Integer = 0
        For Each b As Border In CKL.Children

            Dim Item As CKListItem = b.Tag

            If i Mod 2 = 1 Then
                Brush = FindResource("BK2")
            Else
                Brush = FindResource("BK1")
            End If

            b.Background = Brush

            Item.tBiko.Background = Brush
            Item.tGokei.Background = Brush
            Item.tMeisyo.Background = Brush
            Item.tSuryo.Background = Brush
            i += 1
        Next
    End Sub

    ''' <summary>
    ''' Paints states while dragging. With the left button held, each unmarked button the pointer
    ''' moves over becomes state 1 and adds HyojyunKaisu. With the right button held, any marked
    ''' button (state 1 or 2) returns to 0 and subtracts it. The left button is checked first when
    ''' both are held.
    ''' </summary>
    Private Sub Ha_Move(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)

        Dim b As Button = sender
        Dim tb As TextBlock = b.Content

        Dim Item As CKListItem = tb.Tag
        Dim No As Integer = b.Tag

        If e.LeftButton = MouseButtonState.Pressed Then

            ' The button currently pressed is skipped. Marking it here would make its Click move
            ' it on from 1 to 2 instead of from 0 to 1.
            If Item.Item.S(No) = 0 AndAlso Not b.IsPressed Then

                tb.Foreground = FindResource("TextColor")
                tb.FontSize = 14
                Item.Item.S(No) = 1


                If IsNumeric(Item.tGokei.Text) Then
                    Item.tGokei.Text += Item.Item.HyojyunKaisu
                Else
                    Item.tGokei.Text = Item.Item.HyojyunKaisu
                End If

                If Item.tGokei.Text = "0" Then
                    Item.tGokei.Text = ""
                End If
                tb.Text = SetNo(No Mod 10, Item.Item.S(No))
                MWindow.DataChange = True
            End If
        ElseIf e.RightButton = MouseButtonState.Pressed Then
            If Item.Item.S(No) > 0 Then

                tb.Foreground = FindResource("TextColor2")
                tb.FontSize = 10
                Item.Item.S(No) = 0

                ' As in Ha_Click, a blank or non-numeric total is left unchanged rather than going
                ' negative from nothing.
                If IsNumeric(Item.tGokei.Text) Then
                    Item.tGokei.Text -= Item.Item.HyojyunKaisu
                End If

                If Item.tGokei.Text = "0" Then
                    Item.tGokei.Text = ""
                End If

                tb.Text = SetNo(No Mod 10, Item.Item.S(No))
                MWindow.DataChange = True

            End If
        End If
    End Sub
End Class
