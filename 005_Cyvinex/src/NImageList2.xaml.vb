' Shows a scrollable strip of image thumbnails, each built by Add as a Border holding a Button
' with the thumbnail, a date line and a file name. Each item is an ImageListItem whose Selected
' setter both restyles the item and keeps the owner's SelectedItems list in step, so every
' selection path (clicks, Shift ranges, select-all, drag start) goes through that setter. An
' item's ID must equal its index in Items, because Shift ranges index Items by ID; Add, delete and
' Clear maintain this. Drags hand the Button to the drop target under the "ImageItem2" format.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Collections.Generic
Imports System.Linq
Imports System.Windows.Controls.Primitives
Imports System.IO

Public Class NImageList2

    Public Class ImageListItem
        Public Property Owner As NImageList2
        Private _Selected As Boolean = False
        ''' <summary>
        ''' Setting this needs Owner set and the Button's template applied, since it looks up the
        ''' template part "B". Selecting adds the item to Owner.SelectedItems at most once;
        ''' deselecting removes it.
        ''' </summary>
        Public Property Selected As Boolean
            Get
                Return _Selected
            End Get
            Set(ByVal value As Boolean)
                _Selected = value

                If value = True Then
                    Dim B As Border = Button.Template.FindName("B", Button)
                    B.BorderThickness = New Thickness(1)
                    MainBorder.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#5593D7"))
                    ' The IndexOf check keeps SelectedItems free of duplicates when an already
                    ' selected item is set to True again.
                    If Owner.SelectedItems.IndexOf(Me) < 0 Then Owner.SelectedItems.Add(Me)
                Else
                    Dim B As Border = Button.Template.FindName("B", Button)
                    B.BorderThickness = New Thickness(0)
                    MainBorder.Background = Nothing
                    Owner.SelectedItems.Remove(Me)
                End If
            End Set
        End Property
        Public Property ID As Integer
        Public Property ImageInfo As ImageInfomation
        Public Property MainBorder As Border
        Public Property SubBorder As Border
        Public Property BitmapImage As BitmapImage
        Public Property SmallThumbnailImage As BitmapImage
        Public Property BigThumbnailImage As BitmapImage
        Public Property Image As Image
        Public Property Button As Button
        Public Property FileName As String
        Public Property B As Border
        Public Property TB As TextBlock
        Public Property NewFlg As Boolean = False
    End Class

    Public Enum SelectedModeENum
        [Single]
        Multi
    End Enum
    Public Property SelectedMode As SelectedModeENum = SelectedModeENum.Multi
    Public Property MWindow As MainWindow

    ''' <summary>
    ''' Switches scrolling and touch panning to one axis: True scrolls sideways only, False scrolls
    ''' vertically only.
    ''' </summary>
    Public WriteOnly Property HorizonalMode As Boolean
        Set(ByVal value As Boolean)
            If value = True Then
                Scl.VerticalScrollBarVisibility = ScrollBarVisibility.Disabled
                Scl.HorizontalScrollBarVisibility = ScrollBarVisibility.Auto
                Scl.PanningMode = PanningMode.HorizontalFirst
            Else
                Scl.VerticalScrollBarVisibility = ScrollBarVisibility.Auto
                Scl.HorizontalScrollBarVisibility = ScrollBarVisibility.Disabled
                Scl.PanningMode = PanningMode.VerticalFirst
            End If
        End Set
    End Property
    Public Property MouseShiftMode As Boolean = False
    Public Property DragMode As Boolean = False

    Public Property Items As New List(Of ImageListItem)
    Dim _ItemHeight As Double = 111
    Public Property SelectedItems As New List(Of ImageListItem)
    ''' <summary>
    ''' Anchor for Shift range selection; -1 means no anchor. Until Clear or a delete sets it to -1
    ''' it holds 0, so a first Shift-click then selects a range starting at item 0.
    ''' </summary>
    Public Property LastSelectedID As Integer
    Dim startpoint As Point
    Public Property ScrollHeight As Integer

    ''' <summary>
    ''' The old height is kept in ScrollHeight before doubling, so each call doubles again. If the
    ''' template part is not found, nothing changes.
    ''' </summary>
    Public Sub TouchModeChange()
        Dim sb As System.Windows.Controls.Primitives.ScrollBar = Scl.Template.FindName("PART_HorizontalScrollBar", Scl)
        If sb IsNot Nothing Then
            ScrollHeight = sb.Height
            sb.Height *= 2
        End If
    End Sub
    ''' <summary>
    ''' Collapsed items stay in Items and keep their selection state.
    ''' </summary>
    Public Sub AllVisible(ByVal Bool As Boolean)
        For Each Item As ImageListItem In Items
            If Bool = True Then
                Item.MainBorder.Visibility = Visibility.Visible
            Else
                Item.MainBorder.Visibility = Visibility.Collapsed
            End If
        Next
    End Sub

    Public Event ImageClick As System.EventHandler

    ''' <summary>
    ''' Deselects all items first, so after selecting all, SelectedItems lists the items in the same
    ''' order as Items.
    ''' </summary>
    Public Sub SelectedAll(Optional ByVal Bool As Boolean = True)

        If Bool = False Then
            For Each Item As ImageListItem In Items
                If Item.Selected = True Then Item.Selected = False
            Next

            SelectedItems.Clear()
            Exit Sub

        Else
            For Each Item As ImageListItem In Items
                If Item.Selected = True Then Item.Selected = False
            Next

            SelectedItems.Clear()

            For Each Item As ImageListItem In Items
                If Item.Selected = False Then
                    Item.Selected = True
                End If
            Next

        End If

    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' With DragMode off this does nothing. It records the press point, in the same coordinates as
    ''' the later move check, which uses it to measure the drag distance.
    ''' </summary>
    Private Sub Image_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

        If DragMode = False Then Exit Sub

        If e.LeftButton = MouseButtonState.Pressed Then

            If SelectedMode = SelectedModeENum.Single Then
                SelectedAll(False)
            End If

            Dim Btn As Button = sender
            startpoint = e.GetPosition(Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Without MouseShiftMode or without Shift held, a click toggles the item, and selecting it
    ''' makes it the new anchor. Deselecting leaves the anchor unchanged.
    ''' </summary>
    Private Sub Image_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        Dim Btn As Button = sender
        Dim ILI As ImageListItem = Btn.Tag

        If MouseShiftMode = True Then
            If (Keyboard.Modifiers And ModifierKeys.Shift) <> 0 Then
                If LastSelectedID = -1 Then
                    If ILI.Selected Then
                        ILI.Selected = False
                    Else
                        ILI.Selected = True
                        LastSelectedID = ILI.ID
                    End If
                Else
                    ' Orders the two IDs so the loop runs upward. Example: anchor 2 with a click
                    ' on 5 selects 2 through 5, and a click on 0 selects 0 through 2. Items
                    ' outside the range keep their state, and the anchor does not move.
                    Dim EndID As Integer, StartID As Integer
                    If LastSelectedID > ILI.ID Then
                        EndID = LastSelectedID
                        StartID = ILI.ID
                    Else
                        StartID = LastSelectedID
                        EndID = ILI.ID
                    End If

                    For i As Integer = StartID To EndID

                        ' Relies on ID equalling the index in Items.
                        Items(i).Selected = True
                    Next

                End If
            Else
                If ILI.Selected Then
                    ILI.Selected = False
                Else
                    ILI.Selected = True
                    LastSelectedID = ILI.ID
                End If
            End If
        Else
            If ILI.Selected Then
                ILI.Selected = False
            Else
                ILI.Selected = True
                LastSelectedID = ILI.ID
            End If
        End If
        ' Raised after the selection has changed, with the clicked Button as sender.
        RaiseEvent ImageClick(sender, e)
    End Sub

    Private Sub Image_PreviewMouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)

        If DragMode = False Then Exit Sub

        Dim mpos As Point = e.GetPosition(Nothing)
        Dim Btn As Button = sender

        Dim diff As Vector = startpoint - mpos

        ' A drag starts only after the pointer passes the system threshold on either axis.
        If e.LeftButton = MouseButtonState.Pressed AndAlso _
           (Math.Abs(diff.X) > SystemParameters.MinimumHorizontalDragDistance OrElse _
           Math.Abs(diff.Y) > SystemParameters.MinimumVerticalDragDistance) Then

            Dim ILI As ImageListItem = Btn.Tag

            If ILI.Selected = False Then
                ILI.Selected = True
            End If

            ' The dragged Button is the payload, so a drop target can reach its ImageListItem
            ' through Tag. DoDragDrop does not return until the drag ends.
            Dim data As New DataObject("ImageItem2", Btn)
            DragDrop.DoDragDrop(Btn, data, DragDropEffects.Copy)

        End If
    End Sub

    ''' <summary>
    ''' Unlike the mouse path, any touch move starts a drag right away, with no distance threshold
    ''' and no DragMode check.
    ''' </summary>
    Private Sub Image_TouchMove(ByVal sender As Object, ByVal e As TouchEventArgs)

        Dim Btn As Button = sender
        Dim ILI As ImageListItem = Btn.Tag

        If ILI.Selected = False Then
            ILI.Selected = True
        End If

        Dim data As New DataObject("ImageItem2", Btn)
        DragDrop.DoDragDrop(Btn, data, DragDropEffects.Copy)

    End Sub

    Private Sub MnuDelete_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        If SelectedItems.Count > 0 Then
            ' Asks for confirmation, showing the number of selected files.
            If MessageBox.Show(SelectedItems.Count & "個のファイルを削除してもよろしいですか", "", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.No Then
                Exit Sub
            Else
                ' Removing items from Items does not change SelectedItems, so this loop can run
                ' over it. Each border is only collapsed and stays in the panel's children.
                For Each Item As ImageListItem In SelectedItems
                    Item.B.Visibility = Visibility.Collapsed
                    Items.Remove(Item)
                    Item.ImageInfo.Visible = False
                    NFil.FileDelete(Item.FileName)
                Next
                ' Renumbering afterwards restores the rule that ID equals the index in Items. The
                ' anchor is cleared because old IDs no longer match.
                SelectedAll(False)
                For i As Integer = 0 To Items.Count - 1
                    Items(i).ID = i
                Next
                LastSelectedID = -1
            End If

        Else
            MessageBox.Show("削除するデータを選択して下さい", "")
        End If

    End Sub

    Private Sub MnuItemAll_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        SelectedAll(True)

    End Sub

    ''' <summary>
    ''' When Original is given, the shown name and date come from it and it is stored as
    ''' ImageInfo.SourceFile. FileName is still the file whose thumbnail is shown and which a delete
    ''' removes.
    ''' </summary>
    Public Sub Add(ByVal FileName As String, Optional ByVal Original As String = "")

        Dim ID As Integer = Items.Count
        Dim ILI As New ImageListItem
        Dim C As Integer = 111
        Dim Col As New ColumnDefinition
        Dim B As New Border
        Dim Btn As New Button
        Dim II As New ImageInfomation

        Btn.FocusVisualStyle = Nothing
        AddHandler Btn.Click, AddressOf Image_Click
        AddHandler Btn.TouchMove, AddressOf Image_TouchMove
        AddHandler Btn.PreviewMouseDown, AddressOf Image_MouseDown
        AddHandler Btn.PreviewMouseMove, AddressOf Image_PreviewMouseMove

        Dim MnuCntxt As New ContextMenu

        Dim MnuItemDel As New MenuItem
        MnuItemDel.Header = "ファイル削除"
        MnuCntxt.Items.Add(MnuItemDel)
        AddHandler MnuItemDel.Click, New RoutedEventHandler(AddressOf MnuDelete_Click)

        Dim MnuItemAll As New MenuItem
        MnuItemAll.Header = "全て選択"
        MnuCntxt.Items.Add(MnuItemAll)
        AddHandler MnuItemAll.Click, New RoutedEventHandler(AddressOf MnuItemAll_Click)

        Btn.ContextMenu = MnuCntxt
        ' The menu handlers act on SelectedItems, not on the item that was right-clicked.
        MnuItemDel.Tag = ILI

        ' Uses the thumbnail embedded in the file's EXIF data when there is one. Otherwise it
        ' decodes the file into a thumbnail sized by C.
        Dim BI As BitmapImage = ReadThumbnailFromExifByImage(FileName)

        If BI Is Nothing Then
            BI = New BitmapImage()
            ReadThumBitmapImageFromStream(BI, FileName, C)
        End If

        ILI.BitmapImage = BI
        ILI.MainBorder = B
        ILI.Button = Btn
        ILI.ID = ID
        ILI.Owner = Me
        ILI.B = B

        Dim Img As New Image
        ILI.Image = Img
        ILI.SmallThumbnailImage = BI

        Dim TB2 As New TextBlock

        ILI.TB = TB2
        ILI.ImageInfo = II
        ILI.NewFlg = True

        II.SourceFile = Original

        Dim SP As New StackPanel

        SP.Orientation = Orientation.Vertical
        SP.HorizontalAlignment = HorizontalAlignment.Center

        ' The "I" prefix makes the name a valid element name, since names cannot start with a
        ' digit.
        B.Name = "I" & ID
        B.Tag = ID
        B.BorderThickness = New Thickness(0)
        ' Scales the width to keep the image's aspect ratio at height C. Example: a 160×120
        ' thumbnail gives 111 / 120 × 160 = 148 wide. The 60 added to the height leaves room for
        ' the two text lines.
        B.Width = C / BI.Height * BI.Width
        B.Margin = New Thickness(15, 18, 0, 0)
        B.BorderBrush = New SolidColorBrush(ColorConverter.ConvertFromString("#5593D7"))
        B.Height = C + 60
        B.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#363947"))
        B.Child = SP

        Btn.Style = FindResource("ButtonStyle")
        Img.Source = ILI.SmallThumbnailImage
        Btn.Content = Img
        Btn.Tag = ILI

        SP.Children.Add(Btn)

        Dim TN As New TextBlock

        TB2.Style = FindResource("TBStyle")
        TN.Style = FindResource("TBStyle")

        TN.Margin = New Thickness(0, 8, 0, 0)

        If Original = "" Then
            TB2.Text = Path.GetFileName(FileName)

            TN.Text = New FileInfo(FileName).LastWriteTime.ToString("yyyy/MM/dd")

        Else
            TB2.Text = Path.GetFileName(Original)

            TN.Text = New FileInfo(Original).LastWriteTime.ToString("yyyy/MM/dd")

        End If

        SP.Children.Add(TN)
        SP.Children.Add(TB2)
        TB2.TextWrapping = TextWrapping.Wrap

        ILI.FileName = FileName

        ' The new ID is the count before this Add, so it equals the item's index here.
        Items.Add(ILI)
        IL.Children.Add(ILI.B)

    End Sub

    ''' <summary>
    ''' With Items empty, IDs start again from 0. LastSelectedID is reset to no anchor.
    ''' </summary>
    Public Sub Clear()
        ' With Items empty, IDs start again from 0. LastSelectedID is reset to no anchor.
        LastSelectedID = -1
        IL.Children.Clear()
        Items.Clear()
        SelectedItems.Clear()
    End Sub

    ''' <summary>
    ''' Ctrl+A selects every item.
    ''' </summary>
    Private Sub NImageList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles MyBase.KeyDown
        If (Keyboard.Modifiers And ModifierKeys.Control) <> 0 AndAlso e.Key = Key.A Then
            SelectedAll()
        End If

    End Sub

    ''' <summary>
    ''' Releasing the left button on the control clears the whole selection.
    ''' </summary>
    Private Sub NImageList_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles MyBase.MouseLeftButtonUp

        SelectedAll(False)

    End Sub
End Class
