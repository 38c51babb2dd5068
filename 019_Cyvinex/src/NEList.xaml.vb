' Builds editable rows in code, one per master item, inside ItemPanel, and keeps each row's level
' radio buttons, value box, combo box and note box in step with one another. Add creates a row and
' records its controls in an NEListItem, and each control's DataContext points back to that record
' so the handlers can find their siblings. The Notaction flag silences the change handlers while a
' row is being built. User edits flow through the handlers to MWindow.SetData(Nothing) and set
' MWindow.DataChange. MWindow must be assigned before Add is called, because the handlers use And,
' which evaluates MWindow.NotAction even when Notaction is True.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media

Public Class NEList
    Inherits UserControl

    ''' <summary>
    ''' Per-row record holding the master item and the controls built for it by Add; Index is the
    ''' value of Items.Count when the row was added.
    ''' </summary>
    Public Class NEListItem
        Public Property Owner As NEList
        Public Property ID As Integer
        Public Property Item As RCSubItem
        Public Property MItem As RCMasterItem

        Public Property MainBorder As Border
        Public Property Index As Integer
        Public Property LockTextBlock As TextBlock

        Public Property tMeisyo As TextBlock
        Public Property tValue As TextBox
        Public Property tCmb As ComboBox
        Public Property tBiko As TextBox
        ''' <summary>
        ''' Eleven slots, indices 0 to 10; Add fills indices 0 through MItem.Level.
        ''' </summary>
        Public SButton(10) As RadioButton

        Public Property LockFlg As Boolean
        Public Property SetFlg As Boolean
    End Class

    Public Property MWindow As MainWindow

    ''' <summary>
    ''' Starts as an empty record rather than Nothing.
    ''' </summary>
    Public Property SelectedItem As NEListItem = New NEListItem()
    Public Property SelectedBorderColor As SolidColorBrush = Brushes.Orange
    Public Property BorderColor As SolidColorBrush = Brushes.Black

    Public Property Items As List(Of NEListItem) = New List(Of NEListItem)()

    ''' <summary>
    ''' While True, the text and selection handlers skip their work; Add sets it around row
    ''' construction.
    ''' </summary>
    Public Property Notaction As Boolean = False

    Public Sub New()

        ' この呼び出しは、デザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub

    ''' <summary>
    ''' Clears the visuals and the records together, so the next Add starts again at index 0 with
    ''' the BK1 background.
    ''' </summary>
    Public Sub Clear()
        ItemPanel.Children.Clear()
        Items.Clear()
    End Sub

    Private Sub Item_PreviewMouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)

    End Sub

    ''' <summary>
    ''' Builds a bordered two-row, three-column grid for MItem and appends it to both Items and
    ''' ItemPanel.
    ''' </summary>
    Public Sub Add(MItem As RCMasterItem)
        Notaction = True

        Dim Idx As Integer = Items.Count
        Dim EL As NEListItem = New NEListItem()

        Dim G As Grid = New Grid()
        Dim Bd As Border = New Border()
        EL.Index = Idx
        EL.MItem = MItem

        Bd.BorderThickness = New Thickness(1, 0, 1, 1)
        Bd.BorderBrush = FindResource("BorderColor")

        Dim l As SolidColorBrush
        ' Even indices get BK1 and odd indices get BK2, so row 0 is BK1, row 1 is BK2, and so on.
        If Idx Mod 2 = 0 Then
            l = FindResource("BK1")
        Else
            l = FindResource("BK2")
        End If

        Bd.Background = l
        Bd.Child = G
        Bd.Tag = EL
        EL.MainBorder = Bd

        Items.Add(EL)
        ItemPanel.Children.Add(Bd)

        AddHandler G.PreviewMouseLeftButtonUp, AddressOf Item_PreviewMouseLeftButtonUp

        Dim R1 As RowDefinition = New RowDefinition()
        Dim R2 As RowDefinition = New RowDefinition()
        R1.Height = New GridLength(40)
        R2.Height = New GridLength(40)
        G.RowDefinitions.Add(R1)
        G.RowDefinitions.Add(R2)

        Dim C1 As ColumnDefinition = New ColumnDefinition()
        Dim C2 As ColumnDefinition = New ColumnDefinition()
        Dim C3 As ColumnDefinition = New ColumnDefinition()

        C1.Width = New GridLength(326)
        C2.Width = New GridLength(297)
        C3.Width = New GridLength(309)

        G.ColumnDefinitions.Add(C1)
        G.ColumnDefinitions.Add(C2)
        G.ColumnDefinitions.Add(C3)


        Dim tMeisyo As TextBlock
        tMeisyo = New TextBlock()
        tMeisyo.FontFamily = FindResource("GlobalFont")
        tMeisyo.FontSize = 14
        Grid.SetRow(tMeisyo, 0)
        Grid.SetColumn(tMeisyo, 0)
        tMeisyo.VerticalAlignment = Windows.VerticalAlignment.Center
        tMeisyo.HorizontalAlignment = Windows.HorizontalAlignment.Left
        tMeisyo.Margin = New Thickness(17, 0, 0, 0)
        tMeisyo.Text = MItem.Meisyo
        G.Children.Add(tMeisyo)
        EL.tMeisyo = tMeisyo

        Dim i As Integer
        ' Creates one level button per index from 0 to Level inclusive; for example, a Level of 2
        ' makes buttons 0, 1 and 2. The Tag holds the index as a string for Button_Click.
        For i = 0 To MItem.Level
            Dim r As RadioButton
            r = New RadioButton()
            r.Template = FindResource("ButtonTemplate3")
            Grid.SetRow(r, 1)
            Grid.SetColumn(r, 0)
            Grid.SetColumnSpan(r, 2)
            ' Each button sits 51 pixels right of the previous one, so i = 2 gives a left margin
            ' of 54 + 102 = 156.
            r.Margin = New Thickness(54 + i * 51, 0, 0, 0)
            r.Width = 46
            r.Height = 24
            r.Tag = CStr(i)
            r.DataContext = EL
            r.VerticalAlignment = Windows.VerticalAlignment.Center
            r.HorizontalAlignment = Windows.HorizontalAlignment.Left
            r.Content = CStr(i)
            G.Children.Add(r)
            AddHandler r.Click, AddressOf Button_Click
            If i = 0 Then
                r.IsChecked = True
            End If
            EL.SButton(i) = r
        Next

        Dim tValue As TextBox
        tValue = New TextBox()
        tValue.Height = 25
        tValue.Width = 50
        tValue.FontFamily = FindResource("GlobalFont")
        tValue.FontSize = 14
        Grid.SetRow(tValue, 0)
        Grid.SetColumn(tValue, 1)
        tValue.Margin = New Thickness(13, 0, 0, 0)
        G.Children.Add(tValue)
        tValue.VerticalAlignment = Windows.VerticalAlignment.Center
        tValue.HorizontalAlignment = Windows.HorizontalAlignment.Left
        tValue.HorizontalContentAlignment = Windows.HorizontalAlignment.Right
        tValue.DataContext = EL
        EL.tValue = tValue
        AddHandler tValue.TextChanged, AddressOf TextBox_TextChanged
        ' The value box is hidden when the item does not use a value, and TextBox_TextChanged then
        ' ignores it.
        If MItem.UseValue = False Then tValue.Visibility = Windows.Visibility.Collapsed

        Dim tlk As TextBlock
        tlk = New TextBlock()
        tlk.Height = 20
        tlk.Width = 180
        Grid.SetRow(tlk, 0)
        Grid.SetColumn(tlk, 1)
        ' Occupies the same cell and 83-pixel offset as the combo box, and starts collapsed.
        tlk.Margin = New Thickness(83, 0, 0, 0)
        tlk.VerticalAlignment = Windows.VerticalAlignment.Center
        tlk.HorizontalAlignment = Windows.HorizontalAlignment.Left
        tlk.Visibility = Windows.Visibility.Collapsed
        G.Children.Add(tlk)
        EL.LockTextBlock = tlk

        Dim tBiko As TextBox
        tBiko = New TextBox()
        tBiko.FontFamily = FindResource("GlobalFont")
        tBiko.FontSize = 14
        Grid.SetRow(tBiko, 0)
        Grid.SetColumn(tBiko, 2)
        Grid.SetRowSpan(tBiko, 2)
        tBiko.Margin = New Thickness(0, 0, 0, 0)
        tBiko.AcceptsReturn = True
        tBiko.BorderThickness = New Thickness(0)
        tBiko.HorizontalContentAlignment = Windows.HorizontalAlignment.Left
        tBiko.VerticalContentAlignment = Windows.VerticalAlignment.Top
        ' Uses the row's own background brush so the borderless note box blends into the row.
        tBiko.Background = l
        G.Children.Add(tBiko)
        EL.tBiko = tBiko
        AddHandler tBiko.TextChanged, AddressOf BIKO_TextChanged

        Dim sp As Shapes.Line
        sp = New Shapes.Line
        sp.X1 = 0
        sp.X2 = 0
        sp.Y1 = 0
        ' The 80-pixel height matches the two 40-pixel rows, drawing a divider on the right edge
        ' of column 1.
        sp.Y2 = 80
        sp.VerticalAlignment = Windows.VerticalAlignment.Center
        sp.HorizontalAlignment = Windows.HorizontalAlignment.Right
        sp.Stroke = FindResource("BorderColor")
        sp.StrokeThickness = 1
        Grid.SetRow(sp, 0)
        Grid.SetColumn(sp, 1)
        Grid.SetRowSpan(sp, 2)
        G.Children.Add(sp)

        Dim cmb As ComboBox
        cmb = New ComboBox()
        cmb.Height = 20
        cmb.Width = 180
        Grid.SetRow(cmb, 0)
        Grid.SetColumn(cmb, 1)
        cmb.Margin = New Thickness(83, 0, 0, 0)
        cmb.VerticalAlignment = Windows.VerticalAlignment.Center
        cmb.HorizontalAlignment = Windows.HorizontalAlignment.Left
        cmb.Style = FindResource("ComboStyle")
        AddHandler cmb.SelectionChanged, AddressOf ComboBox_SelectionChanged

        G.Children.Add(cmb)

        ' Adds one entry per level, indexed 0 to Level, so SubItems needs at least Level + 1
        ' elements. Each entry's Tag carries its sub-item and its DataContext carries the row, for
        ' ComboBox_SelectionChanged.
        If Not MItem.SubItems Is Nothing Then
            Dim j As Integer
            For j = 0 To MItem.Level
                Dim TB As TextBlock
                TB = New TextBlock()
                TB.FontFamily = FindResource("GlobalFont")
                TB.FontSize = 12
                TB.Text = MItem.SubItems(j).Meisyo
                TB.Tag = MItem.SubItems(j)
                TB.DataContext = EL
                cmb.Items.Add(TB)
                If j = 0 Then
                    EL.tBiko.Text = MItem.SubItems(0).Biko
                End If
            Next
            ' Selecting index 0 here happens while Notaction is True, so the selection handler
            ' does not rewrite the note box or notify MWindow.
            cmb.SelectedIndex = 0
        End If
        EL.tCmb = cmb

        Idx += 1

        Notaction = False
    End Sub

    ''' <summary>
    ''' Marks the data as changed on any note edit, unless either suppress flag is set.
    ''' </summary>
    Private Sub BIKO_TextChanged(sender As Object, e As TextChangedEventArgs)
        If Not Notaction And Not MWindow.NotAction Then
            MWindow.DataChange = True
        End If

    End Sub

    ''' <summary>
    ''' A visible, non-empty numeric value selects the first sub-item whose Min..Max range includes
    ''' it, with both bounds inclusive. For example, with ranges 0–10 and 10–20, the value 10 picks
    ''' index 0 because the loop exits on the first match. Any numeric entry marks the data as
    ''' changed, even if no range matches.
    ''' </summary>
    Private Sub TextBox_TextChanged(sender As Object, e As TextChangedEventArgs)
        If Not Notaction And Not MWindow.NotAction Then
            Dim TB As TextBox = sender
            If TB.Visibility <> Visibility.Collapsed Then
                If TB.Text <> "" Then
                    If IsNumeric(TB.Text) Then
                        Dim TBEL As NEListItem = TB.DataContext
                        Dim V As Double = CDbl(TB.Text)
                        Dim i As Integer
                        If Not TBEL.MItem.SubItems Is Nothing Then
                            For i = 0 To TBEL.MItem.Level
                                Dim MIS As RCMasterSubItem = TBEL.MItem.SubItems(i)
                                If MIS.Max >= V And V >= MIS.Min Then
                                    ' If the index actually changes, ComboBox_SelectionChanged
                                    ' also runs and loads that sub-item's Biko into the note box.
                                    TBEL.tCmb.SelectedIndex = i
                                    TBEL.SButton(i).IsChecked = True
                                    MWindow.SetData(Nothing)
                                    Exit For
                                End If
                            Next
                        End If
                        MWindow.DataChange = True
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same inclusive range lookup without setting DataChange itself. However, a
    ''' changed combo index still triggers ComboBox_SelectionChanged, which notifies MWindow unless
    ''' a suppress flag is set.
    ''' </summary>
    Public Sub SetIndex(nel As NEListItem)
        If IsNumeric(nel.tValue.Text) AndAlso nel.MItem.SubItems IsNot Nothing Then
            Dim V As Double = CDbl(nel.tValue.Text)
            Dim i As Integer
            For i = 0 To nel.MItem.Level
                Dim MIS As RCMasterSubItem = nel.MItem.SubItems(i)
                If MIS.Max >= V And V >= MIS.Min Then
                    nel.tCmb.SelectedIndex = i
                    nel.SButton(i).IsChecked = True
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs only for a button that ends up checked. It maps the button's Tag back to the combo
    ''' index, so the combo selection, and through its handler the note box, follow the clicked
    ''' level.
    ''' </summary>
    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        Dim rb As RadioButton = sender
        If Not rb.IsChecked Then Exit Sub
        Dim ell As NEListItem = rb.DataContext
        ell.tCmb.SelectedIndex = CInt(rb.Tag)
        MWindow.SetData(Nothing)
        MWindow.DataChange = True
    End Sub

    ''' <summary>
    ''' Reads the selected TextBlock's Tag to get the sub-item and its DataContext to get the row.
    ''' It then copies the sub-item's Biko into the note box and checks the matching level button.
    ''' Because the combo and the buttons share indices 0 to Level, SelectedIndex addresses SButton
    ''' directly.
    ''' </summary>
    Private Sub ComboBox_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        If Not Notaction And Not MWindow.NotAction Then
            Dim CB As ComboBox = sender
            Dim TB As TextBlock = CB.SelectedItem
            Dim rcms As RCMasterSubItem = TB.Tag
            Dim ell As NEListItem = TB.DataContext

            ell.tBiko.Text = rcms.Biko
            ell.SButton(CB.SelectedIndex).IsChecked = True
            MWindow.SetData(Nothing)
            MWindow.DataChange = True
        End If
    End Sub
End Class
