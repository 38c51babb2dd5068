' Builds and manages, in code, a list of medicine rows. Each call to Add creates one bordered row
' with a name area, a category pill, a 参照 button, dose and prescribed-quantity boxes with unit
' labels, a usage line and a delete button, then appends that row to Items and to EL in step. Each
' button's Tag carries its row's NEListItem, which is how Master_Click and DeleteButton_Click find
' the controls to fill or clear. Master_Click fills a row from the item picked in a WinMaster
' dialog, and SetItem fills a row from a given item; both store that item on the row. DeleteItem
' removes a row by its position from both collections.
Imports System.Windows.Markup

Public Class NEList

    Property MWindow As MainWindow
    Property SelectedItem As New NEListItem
    Property SelectedBorderColor As SolidColorBrush = Brushes.Orange
    Property BorderColor As SolidColorBrush = Brushes.Black

    ''' <summary>
    ''' Rows in the order Add created them, kept in step with EL's children so that one position
    ''' serves both in DeleteItem.
    ''' </summary>
    Property Items As New List(Of NEListItem)

    ''' <summary>
    ''' Holds one row's index, its outer border, the controls that SetItem, Master_Click and
    ''' DeleteButton_Click write to, and the medicine item currently shown, which is Nothing after a
    ''' clear.
    ''' </summary>
    Public Class NEListItem

        Property Owner As NEList
        Property Item As MedicineMasterItem
        Property MainBorder As Border
        Property Index As Integer
        Property tMeisyo As TextBlock
        Property sB As Border
        Property tYoho As TextBlock
        Property tYoryo As TextBox
        Property tSyohoryo As TextBox
        Property tYoryoTani As TextBlock
        Property tSyohoryoTani As TextBlock
    End Class


    Private Sub Item_PreviewMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs)

    End Sub

    Public Sub Add()
        ' The count taken before the append becomes the new row's index, so the first row gets 0
        ' and each later row gets the next number.
        Dim idx = Items.Count
        Dim NI As New NEListItem
        Dim MGrid As New Grid
        Dim MBorder As New Border


        NI.Index = idx
        MBorder.BorderThickness = New Thickness(1, 0, 1, 1)
        ' Even and odd indexes alternate the two brushes, so rows 0, 1 and 2 get B1, B2 and B1;
        ' FindResource throws if a key is not found.
        If idx Mod 2 = 0 Then
            MBorder.Background = FindResource("B1")
        Else
            MBorder.Background = FindResource("B2")
        End If

        MBorder.BorderBrush = FindResource("BorderColor")
        MBorder.Child = MGrid
        ' Every clickable part of the row carries the same NEListItem, so a handler can reach all
        ' of the row's controls from its sender.
        MBorder.Tag = NI
        AddHandler MGrid.PreviewMouseLeftButtonUp, AddressOf Item_PreviewMouseLeftButtonUp

        'グリッドの縦幅を設定
        Dim R0 As New RowDefinition
        Dim R1 As New RowDefinition
        ' Two rows of 40 give the 80 that the vertical divider lines below are drawn to.
        R0.Height = New GridLength(40)
        R1.Height = New GridLength(40)
        MGrid.RowDefinitions.Add(R0)
        MGrid.RowDefinitions.Add(R1)
        'グリッドの横幅を設定
        Dim C0 As New ColumnDefinition
        Dim C1 As New ColumnDefinition
        Dim C2 As New ColumnDefinition
        Dim C3 As New ColumnDefinition
        ' The columns total 282 + 110 + 122 + 46 = 560: name, dose, prescribed quantity and the
        ' delete button.
        C0.Width = New GridLength(282)
        C1.Width = New GridLength(110)
        C2.Width = New GridLength(122)
        C3.Width = New GridLength(46)
        MGrid.ColumnDefinitions.Add(C0)
        MGrid.ColumnDefinitions.Add(C1)
        MGrid.ColumnDefinitions.Add(C2)
        MGrid.ColumnDefinitions.Add(C3)

        ' This inner grid spans both rows of the name column, and the pill, the name and the 参照
        ' button are layered in it by alignment and margin.
        Dim TG As New Grid
        Grid.SetRow(TG, 0)
        Grid.SetColumn(TG, 0)
        Grid.SetRowSpan(TG, 2)

        MGrid.Children.Add(TG)

        'カテゴリ
        Dim MBorderK As New Border
        MBorderK.CornerRadius = New CornerRadius(9)
        MBorderK.Width = 58
        MBorderK.Height = 18
        ' Hidden rather than Collapsed, so the pill stays invisible until a pick sets its text and
        ' colour and then shows it.
        MBorderK.Visibility = Visibility.Hidden
        MBorderK.Margin = New Thickness(16, 8, 0, 0)
        MBorderK.VerticalAlignment = Windows.VerticalAlignment.Top
        MBorderK.HorizontalAlignment = Windows.HorizontalAlignment.Left

        Dim TB35 As New TextBlock
        MBorderK.Child = TB35
        TB35.Foreground = New SolidColorBrush(Colors.White)
        TB35.FontFamily = FindResource("GlobalFont")
        TB35.FontSize = 12
        TB35.VerticalAlignment = Windows.VerticalAlignment.Center
        TB35.HorizontalAlignment = Windows.HorizontalAlignment.Center

        TG.Children.Add(MBorderK)
        NI.sB = MBorderK

        '名称
        Dim TB2 As New TextBlock
        TB2.FontFamily = FindResource("GlobalFont")
        TB2.HorizontalAlignment = Windows.HorizontalAlignment.Left
        TB2.VerticalAlignment = Windows.VerticalAlignment.Top
        TB2.FontSize = 14
        TB2.Foreground = FindResource("TextColor")
        ' The top margin of 32 clears the pill, which ends at 8 + 18 = 26, so the name sits just
        ' below it.
        TB2.Margin = New Thickness(16, 32, 0, 0)
        TG.Children.Add(TB2)
        NI.tMeisyo = TB2

        '選択ボタン
        Dim B1 As New Button
        B1.FocusVisualStyle = Nothing
        Grid.SetRow(B1, 0)
        Grid.SetColumn(B1, 0)
        B1.Tag = "参照"
        B1.Template = FindResource("ButtonTemplate4")
        ' Master_Click reads this Tag back as the row to fill.
        B1.Tag = NI
        B1.Width = 46
        B1.Height = 24
        B1.HorizontalAlignment = Windows.HorizontalAlignment.Right
        B1.VerticalAlignment = Windows.VerticalAlignment.Center
        B1.Margin = New Thickness(0, 0, 8, 0)

        Dim TB3 As New TextBlock
        TB3.Foreground = Brushes.White
        TB3.FontFamily = FindResource("GlobalFont")
        TB3.VerticalAlignment = Windows.VerticalAlignment.Center
        TB3.HorizontalAlignment = Windows.HorizontalAlignment.Center
        TB3.FontSize = 14
        TB3.Text = "参照"

        B1.Content = TB3

        AddHandler B1.Click, AddressOf Master_Click

        TG.Children.Add(B1)


        '用量
        Dim TB15 As New TextBlock
        TB15.Foreground = FindResource("CommentColor")
        TB15.FontFamily = FindResource("GlobalFont")
        TB15.FontSize = 8
        TB15.Text = "用量"
        TB15.VerticalAlignment = Windows.VerticalAlignment.Top
        TB15.HorizontalAlignment = Windows.HorizontalAlignment.Left
        TB15.Margin = New Thickness(1, 1, 0, 0)
        Grid.SetRow(TB15, 1)
        Grid.SetColumn(TB15, 1)
        MGrid.Children.Add(TB15)

        Dim SP As New StackPanel
        SP.Orientation = Orientation.Horizontal
        SP.HorizontalAlignment = Windows.HorizontalAlignment.Right
        SP.VerticalAlignment = Windows.VerticalAlignment.Bottom
        SP.Margin = New Thickness(0, 0, 2, 2)
        Grid.SetRow(SP, 1)
        Grid.SetColumn(SP, 1)
        MGrid.Children.Add(SP)

        Dim tYoryo As New TextBox
        tYoryo.VerticalContentAlignment = Windows.VerticalAlignment.Center
        tYoryo.HorizontalContentAlignment = Windows.HorizontalAlignment.Right
        tYoryo.BorderThickness = New Thickness(0)
        tYoryo.Height = 25
        tYoryo.FontFamily = FindResource("GlobalFont")
        tYoryo.FontSize = 18
        tYoryo.Foreground = FindResource("TextColor")
        ' The box takes the row's stripe brush so it blends into the row; this happens only at
        ' creation, so a row keeps its stripe even if rows are later removed.
        tYoryo.Background = MBorder.Background
        tYoryo.Width = 80

        SP.Children.Add(tYoryo)

        NI.tYoryo = tYoryo


        Dim TB16 As New TextBlock
        TB16.Foreground = FindResource("TextColor")
        TB16.FontFamily = FindResource("GlobalFont")
        TB16.FontSize = 14
        TB16.Text = ""
        TB16.VerticalAlignment = Windows.VerticalAlignment.Bottom
        TB16.HorizontalAlignment = Windows.HorizontalAlignment.Center
        TB16.Margin = New Thickness(1, 0, 1, 0)
        ' The unit labels stay empty until an item is applied to the row.
        NI.tYoryoTani = TB16

        SP.Children.Add(TB16)

        '処方
        Dim TB1 As New TextBlock
        TB1.Foreground = FindResource("CommentColor")
        TB1.FontFamily = FindResource("GlobalFont")
        TB1.FontSize = 8
        TB1.Text = "処方量"
        TB1.VerticalAlignment = Windows.VerticalAlignment.Top
        TB1.HorizontalAlignment = Windows.HorizontalAlignment.Left
        TB1.Margin = New Thickness(1, 1, 0, 0)

        Grid.SetRow(TB1, 1)
        Grid.SetColumn(TB1, 2)
        MGrid.Children.Add(TB1)

        Dim SP1 As New StackPanel
        SP1.Orientation = Orientation.Horizontal
        SP1.HorizontalAlignment = Windows.HorizontalAlignment.Right
        SP1.VerticalAlignment = Windows.VerticalAlignment.Bottom
        SP1.Margin = New Thickness(0, 0, 2, 2)
        Grid.SetRow(SP1, 1)
        Grid.SetColumn(SP1, 2)
        MGrid.Children.Add(SP1)

        Dim tSyohoryo As New TextBox
        tSyohoryo.VerticalContentAlignment = Windows.VerticalAlignment.Center
        tSyohoryo.HorizontalContentAlignment = Windows.HorizontalAlignment.Right
        tSyohoryo.BorderThickness = New Thickness(0)
        tSyohoryo.Height = 25
        tSyohoryo.FontFamily = FindResource("GlobalFont")
        tSyohoryo.FontSize = 18
        tSyohoryo.Foreground = FindResource("TextColor")
        tSyohoryo.Background = MBorder.Background
        tSyohoryo.Width = 80

        SP1.Children.Add(tSyohoryo)

        NI.tSyohoryo = tSyohoryo

        Dim TB19 As New TextBlock
        TB19.Foreground = FindResource("TextColor")
        TB19.FontFamily = FindResource("GlobalFont")
        TB19.FontSize = 14
        TB19.Text = ""
        TB19.VerticalAlignment = Windows.VerticalAlignment.Bottom
        TB19.HorizontalAlignment = Windows.HorizontalAlignment.Center
        TB19.Margin = New Thickness(1, 0, 1, 0)

        NI.tSyohoryoTani = TB19

        SP1.Children.Add(TB19)

        '用法テキスト
        Dim TB23 As New TextBlock
        TB23.Foreground = FindResource("TextColor")
        TB23.FontFamily = FindResource("GlobalFont")
        TB23.FontSize = 14
        TB23.Text = ""
        TB23.VerticalAlignment = Windows.VerticalAlignment.Center
        TB23.HorizontalAlignment = Windows.HorizontalAlignment.Left
        TB23.Margin = New Thickness(6, 1, 1, 0)

        Grid.SetRow(TB23, 0)
        Grid.SetColumn(TB23, 1)
        ' The usage text spans the dose and quantity columns in the top row, above the two input
        ' boxes.
        Grid.SetColumnSpan(TB23, 2)

        NI.tYoho = TB23

        MGrid.Children.Add(TB23)

        '削除ボタン
        Dim BB As New Button
        BB.FocusVisualStyle = Nothing
        BB.Template = FindResource("OpeButtonTemplate")
        Grid.SetRow(BB, 0)
        Grid.SetColumn(BB, 3)
        Grid.SetRowSpan(BB, 2)

        Dim Img As New Image
        Img.Source = FindResource("ImgDelete")
        BB.Content = Img

        ' DeleteButton_Click uses this Tag to clear only its own row.
        BB.Tag = NI
        BB.Width = 17
        BB.Height = 16
        AddHandler BB.Click, AddressOf DeleteButton_Click
        MGrid.Children.Add(BB)

        Dim L1 As New Line
        With L1
            .X1 = 0
            ' For example, 110 + 122 = 232, so the line runs under the usage text across both
            ' middle columns.
            .X2 = C1.Width.Value + C2.Width.Value
            .Y1 = 0
            .Y2 = 0
            .VerticalAlignment = Windows.VerticalAlignment.Bottom
            .HorizontalAlignment = Windows.HorizontalAlignment.Left
            .Stroke = FindResource("BorderColor")
            .StrokeThickness = 1
            Grid.SetRow(L1, 0)
            Grid.SetColumn(L1, 1)
            Grid.SetColumnSpan(L1, 2)
            MGrid.Children.Add(L1)
        End With

        Dim L2 As New Line
        With L2
            .X1 = 0
            .X2 = 0
            .Y1 = 0
            ' 80 is the height of both rows, so this line divides the name column from the middle
            ' columns along the row's full height.
            .Y2 = 80
            .VerticalAlignment = Windows.VerticalAlignment.Top
            .HorizontalAlignment = Windows.HorizontalAlignment.Right
            .Stroke = FindResource("BorderColor")
            .StrokeThickness = 1
            Grid.SetRow(L2, 0)
            Grid.SetColumn(L2, 0)
            Grid.SetRowSpan(L2, 2)
            MGrid.Children.Add(L2)
        End With

        Dim L3 As New Line
        With L3
            .X1 = 0
            .X2 = 0
            .Y1 = 0
            ' This line marks the left edge of the delete column over the full 80.
            .Y2 = 80
            .VerticalAlignment = Windows.VerticalAlignment.Top
            .HorizontalAlignment = Windows.HorizontalAlignment.Left
            .Stroke = FindResource("BorderColor")
            .StrokeThickness = 1
            Grid.SetRow(L3, 0)
            Grid.SetColumn(L3, 3)
            Grid.SetRowSpan(L3, 2)
            MGrid.Children.Add(L3)
        End With

        Dim L4 As New Line
        With L4
            .X1 = 0
            .X2 = 0
            .Y1 = 0
            ' 40 covers only the bottom row, separating the dose box from the prescribed-quantity
            ' box.
            .Y2 = 40
            .VerticalAlignment = Windows.VerticalAlignment.Top
            .HorizontalAlignment = Windows.HorizontalAlignment.Right
            .Stroke = FindResource("BorderColor")
            .StrokeThickness = 1
            Grid.SetRow(L4, 1)
            Grid.SetColumn(L4, 1)

            MGrid.Children.Add(L4)
        End With

        ' The row is added to Items and to EL in the same call, which keeps their positions
        ' aligned.
        NI.MainBorder = MBorder
        Me.Items.Add(NI)
        Me.EL.Children.Add(MBorder)

    End Sub

    Private Sub Master_Click(sender As Object, e As RoutedEventArgs)

        ' Tag was set to the row's NEListItem in Add; MWindow must be set before any click, as its
        ' members are read next.
        Dim ni As NEListItem = CType(CType(sender, Button).Tag, NEListItem)
        Dim W As New WinMaster
        W.gr = MWindow.gr
        W.m = MWindow.m

        W.Owner = Me.MWindow
        ' ShowDialog returns a nullable Boolean, so a cancelled or closed dialog, giving False or
        ' Nothing, leaves the row untouched.
        If W.ShowDialog = True Then
            Dim Item = W.SelectedItem
            ni.tMeisyo.Text = Item.Meisyo
            ' A quantity of 2.5 is shown as "2.5", while 0 or a negative value leaves the box
            ' blank.
            If Item.Syohoryo > 0 Then
                ni.tSyohoryo.Text = Item.Syohoryo
            Else
                ni.tSyohoryo.Text = ""
            End If
            ni.tSyohoryoTani.Text = Item.SyohoTani
            ni.tYoho.Text = Item.Yoho
            ' A dose of zero or less is shown blank; a dose that is no number is shown as it is.
            If Not IsNumeric(Item.Yoryo) OrElse CDbl(Item.Yoryo) > 0 Then
                ni.tYoryo.Text = Item.Yoryo
            Else
                ni.tYoryo.Text = ""
            End If
            ni.tYoryoTani.Text = Item.YoryoTani

            ' A Kbn outside these three cases leaves the pill's text and colour as they were, but
            ' the line after the Select still makes the pill visible.
            Select Case Item.Kbn
                Case MedicineKbnEnum.Naifuku
                    CType(ni.sB.Child, TextBlock).Text = "内服薬"
                    ni.sB.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#8477CE"))
                Case MedicineKbnEnum.Gaiyo
                    CType(ni.sB.Child, TextBlock).Text = "外用薬"
                    ni.sB.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#66C66D"))
                Case MedicineKbnEnum.Tonpuku
                    CType(ni.sB.Child, TextBlock).Text = "頓服薬"
                    ni.sB.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#FF7A4D"))
            End Select
            ni.sB.Visibility = Visibility.Visible

            ' The item is stored before Preview runs, so the preview reads the new pick.
            ni.Item = W.SelectedItem
            MWindow.Preview()
        End If


    End Sub

    ''' <summary>
    ''' Unlike Master_Click, this shows the quantity and dose as they are, including zero, and does
    ''' not call Preview; ni must be a row created by Add, because sB's child is cast to a
    ''' TextBlock.
    ''' </summary>
    Public Sub SetItem(ni As NEListItem, Item As MedicineMasterItem)
        ni.tMeisyo.Text = Item.Meisyo
        ni.tSyohoryo.Text = Item.Syohoryo
        ni.tSyohoryoTani.Text = Item.SyohoTani
        ni.tYoho.Text = Item.Yoho
        ni.tYoryo.Text = Item.Yoryo
        ni.tYoryoTani.Text = Item.YoryoTani


        Select Case Item.Kbn
            Case MedicineKbnEnum.Naifuku
                CType(ni.sB.Child, TextBlock).Text = "内服薬"
                ni.sB.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#8477CE"))
            Case MedicineKbnEnum.Gaiyo
                CType(ni.sB.Child, TextBlock).Text = "外用薬"
                ni.sB.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#66C66D"))
            Case MedicineKbnEnum.Tonpuku
                CType(ni.sB.Child, TextBlock).Text = "頓服薬"
                ni.sB.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#FF7A4D"))
        End Select
        ni.sB.Visibility = Visibility.Visible
        ni.Item = Item
    End Sub

    Private Sub DeleteButton_Click(sender As Object, e As RoutedEventArgs)
        Dim ni As NEListItem = CType(CType(sender, Button).Tag, NEListItem)
        ni.tMeisyo.Text = ""
        ni.tSyohoryo.Text = ""
        ni.tSyohoryoTani.Text = ""
        ni.tYoho.Text = ""
        ni.tYoryo.Text = ""
        ni.tYoryoTani.Text = ""
        ' The pill is collapsed here, but the name keeps its own top margin in the shared cell, so
        ' the layout does not move.
        ni.sB.Visibility = Windows.Visibility.Collapsed
        ' Setting the item to Nothing marks the row as empty while the row itself stays in Items
        ' and EL.
        ni.Item = Nothing
        ' The preview drops the row at once, as it takes in a picked one.
        MWindow.Preview()

    End Sub

    ''' <summary>
    ''' Index must be from 0 to Items.Count - 1, or RemoveAt throws before EL is touched. The Index
    ''' values stored on later rows are left as they are.
    ''' </summary>
    Public Sub DeleteItem(Index As Integer)
        Items.RemoveAt(Index)
        EL.Children.RemoveAt(Index)
    End Sub

    Public Sub New()

        ' この呼び出しはデザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub
End Class
