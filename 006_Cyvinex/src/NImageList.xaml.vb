' Builds and manages a scrollable list of image thumbnails, each wrapped in a bordered card with
' its button, date or name label and optional extra label and marker, and tracks which cards are
' selected. Add builds the card controls into Items, and Sort orders them by date. It then copies
' them into DisplayedItems and places them into IL, either all at once or in batches of
' AddItemCount through DisplayedItems2, with more batches appended when the user scrolls to the
' bottom. Thumbnails are loaded by posting SetThumbnailImage calls to the UI dispatcher at a
' priority held in a shared field. Per-type visibility flags, click, touch and drag handlers all
' update the selection through ImageListItem.Selected, which also keeps SelectedItems in step.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Shapes
Imports System.Windows.Threading

Public Class NImageList
    Public UI As UIHelper
    Private _ItemHeight As Double
    Public Property ItemHeight As Double
        Get
            Return _ItemHeight
        End Get

        Set(value As Double)
            ' Resizes existing cards to keep each thumbnail's aspect ratio, for example a new
            ' height of 120 with a 160x120 source gives a width of 120/120*160+16 = 176. Only
            ' cards whose image source is already set are touched, and each source is cast to
            ' BitmapImage.
            _ItemHeight = value
            For i As Integer = 0 To Items.Count - 1
                Dim item As ImageListItem = Items(i)
                If item.Image.Source IsNot Nothing Then
                    item.MainBorder.Width = _ItemHeight / CType(item.Image.Source, BitmapImage).PixelHeight * CType(item.Image.Source, BitmapImage).PixelWidth + 16
                    ' A card that has TB2 carries a third 25-unit row, so it is 25 taller than one
                    ' with only the date row.
                    If item.TB2 IsNot Nothing Then
                        item.MainBorder.Height = _ItemHeight + 40 + 25
                    Else
                        item.MainBorder.Height = _ItemHeight + 40
                    End If
                End If
            Next
        End Set
    End Property

    Private _ScrollMode As Boolean = False
    ''' <summary>
    ''' When true, touch manipulation on IL is turned off and the scroll viewer pans, horizontal
    ''' first; when false, manipulation is restored and panning is disabled.
    ''' </summary>
    Public Property ScrollMode As Boolean
        Get
            Return _ScrollMode
        End Get
        Set(value As Boolean)
            _ScrollMode = value
            If value Then
                IL.IsManipulationEnabled = False
                Scl.PanningMode = PanningMode.HorizontalFirst
            Else
                IL.IsManipulationEnabled = True
                Scl.PanningMode = PanningMode.None
            End If
        End Set
    End Property
    Private _SortOrder As SortOrderEnum = SortOrderEnum.Date
    Public Enum SortOrderEnum
        [Date]
        Kind
    End Enum

    Private _Hyojibi As DateTime
    Public Property Hyojibi As DateTime
        Get
            Return _Hyojibi
        End Get
        Set(value As DateTime)
            _Hyojibi = value
            VisibleChange()
        End Set
    End Property
    Private _BS As BaseSettingInfo

    Public Property BS As BaseSettingInfo
        Get
            Return _BS
        End Get
        Set(value As BaseSettingInfo)
            _BS = value
        End Set
    End Property

    Private _BikoHyojiMode As Boolean
    Public Property BikoHyojiMode As Boolean
        Get
            Return _BikoHyojiMode
        End Get
        Set(value As Boolean)
            _BikoHyojiMode = value
        End Set
    End Property
    Private _FusenHyojiMode As Boolean
    Public Property FusenHyojiMode As Boolean
        Get
            Return _FusenHyojiMode
        End Get
        Set(value As Boolean)
            _FusenHyojiMode = value
        End Set
    End Property

    Private _gr As GlobalRegistry
    Public Property gr As GlobalRegistry
        Get
            Return _gr
        End Get
        Set(value As GlobalRegistry)
            _gr = value
        End Set
    End Property
    Private _MWindow As MainWindow
    Public Property MWindow As MainWindow
        Get
            Return _MWindow
        End Get
        Set(value As MainWindow)
            _MWindow = value
        End Set
    End Property

    Public Property PrintMode As Boolean = False
    Public Property ShadowMode As Boolean
    Public Property MouseShiftMode As Boolean = False
    Public Property DragMode As Boolean = False

    ''' <summary>
    ''' Items keeps insertion order, so an item's ID is its index here; Image_Click relies on this
    ''' when it looks up Items(LastSelectedID).
    ''' </summary>
    Public Property Items As New List(Of ImageListItem)
    Public Property SelectedItems As New List(Of ImageListItem)
    ''' <summary>
    ''' DisplayedItems holds the sorted order of every item, while DisplayedItems2 is the prefix of
    ''' that order whose cards have actually been placed into IL; only those receive thumbnails.
    ''' </summary>
    Public Property DisplayedItems As New List(Of ImageListItem)
    Public Property DisplayedItems2 As New List(Of ImageListItem)
    Public Property AddItemCount As Integer = 30 '一回で追加する写真の数
    Public Property UseDelayPictureReadFlg As Boolean = True ''画像の一斉表示をするか遅延表示をするか
    ''' <summary>
    ''' -1 means there is no anchor for a Shift-click range selection; Sort and Clear reset it to
    ''' that value.
    ''' </summary>
    Public Property LastSelectedID As Integer
    ''' <summary>
    ''' When true, thumbnail loading and scroll-triggered batch loading are suppressed.
    ''' </summary>
    Public Property NotAction As Boolean = False

    Public Event ImageClick As EventHandler

    ''' <summary>
    ''' Each type flag's setter reruns VisibleChange, so changing one flag re-filters every card and
    ''' queues thumbnail loads again.
    ''' </summary>
    Private _PanoVisible As Boolean = True
    Public Property PanoVisible As Boolean
        Get
            Return _PanoVisible
        End Get
        Set(value As Boolean)
            _PanoVisible = value
            VisibleChange()
        End Set
    End Property
    Private _IntraOralVisible As Boolean = True
    Public Property IntraOralVisible As Boolean
        Get
            Return _IntraOralVisible
        End Get
        Set(value As Boolean)
            _IntraOralVisible = value
            VisibleChange()
        End Set
    End Property
    Private _CTVisible As Boolean = True
    Public Property CTVisible As Boolean
        Get
            Return _CTVisible
        End Get
        Set(value As Boolean)
            _CTVisible = value
            VisibleChange()
        End Set
    End Property
    Private _CephaloVisible As Boolean = True
    Public Property CephaloVisible As Boolean
        Get
            Return _CephaloVisible
        End Get
        Set(value As Boolean)
            _CephaloVisible = value
            VisibleChange()
        End Set
    End Property
    Private _DentalVisible As Boolean = True
    Public Property DentalVisible As Boolean
        Get
            Return _DentalVisible
        End Get
        Set(value As Boolean)
            _DentalVisible = value
            VisibleChange()
        End Set
    End Property
    Private _ClinicalVisible As Boolean = True
    Public Property ClinicalVisible As Boolean
        Get
            Return _ClinicalVisible
        End Get
        Set(value As Boolean)
            _ClinicalVisible = value
            VisibleChange()
        End Set
    End Property
    Private _VideoVisible As Boolean = True
    Public Property VideoVisible As Boolean
        Get
            Return _VideoVisible
        End Get
        Set(value As Boolean)
            _VideoVisible = value
            VisibleChange()
        End Set
    End Property
    Private _EtcVisible As Boolean = True
    Public Property EtcVisible As Boolean
        Get
            Return _EtcVisible
        End Get
        Set(value As Boolean)
            _EtcVisible = value
            VisibleChange()
        End Set
    End Property
    Private _SetPictureVisible As Boolean = True
    Public Property SetPictureVisible As Boolean
        Get
            Return _SetPictureVisible
        End Get
        Set(value As Boolean)
            _SetPictureVisible = value
            VisibleChange()
        End Set
    End Property


    Public Sub New()

        ' この呼び出しは、デザイナーで必要です。
        InitializeComponent()
        UI = New UIHelper(gr, BS)
        ' InitializeComponent() 呼び出しの後で初期化を追加します。
    End Sub

    ''' <summary>
    ''' Reapplies the type filter to all items and then queues thumbnails for the loaded ones, since
    ''' SetThumbnailImage skips cards that are collapsed.
    ''' </summary>
    Public Sub VisibleChange()
        For Each i In Items
            VisibleChangeSolo(i)
        Next
        SetThumbnail()
    End Sub
    ''' <summary>
    ''' Collapses the card first and shows it again only if the flag for its ImageType is on; any
    ''' type not listed explicitly, including Other, falls under EtcVisible.
    ''' </summary>
    Private Sub VisibleChangeSolo(i As ImageListItem)
        Dim B As Boolean = True
        i.MainBorder.Visibility = Visibility.Collapsed
        Select Case i.ImageInfo.ImageType
            Case ImageTypeEnum.Cephalo
                If _CephaloVisible = False Then
                    B = False
                End If
            Case ImageTypeEnum.CT
                If _CTVisible = False Then
                    B = False
                End If
            Case ImageTypeEnum.Dental
                If _DentalVisible = False Then
                    B = False
                End If
            Case ImageTypeEnum.IntraOral
                If _IntraOralVisible = False Then
                    B = False
                End If
            Case ImageTypeEnum.Panorama
                If _PanoVisible = False Then
                    B = False
                End If
            Case ImageTypeEnum.Video
                If _VideoVisible = False Then
                    B = False
                End If
            Case ImageTypeEnum.SetPicture
                If _SetPictureVisible = False Then
                    B = False
                End If
            Case ImageTypeEnum.Clinical
                If _ClinicalVisible = False Then
                    B = False
                End If
            Case Else
                If _EtcVisible = False Then
                    B = False
                End If
        End Select

        If B Then
            i.MainBorder.Visibility = Visibility.Visible
        Else
            i.MainBorder.Visibility = Visibility.Collapsed
            ' Deselecting through the property also removes the item from SelectedItems, so a
            ' hidden card never stays in the selection.
            If i.Selected Then
                i.Selected = False
            End If
        End If


    End Sub

    ''' <summary>
    ''' With False, only clears the selection. With the default True, it clears and then selects
    ''' every item in DisplayedItems, which adds each one to SelectedItems through the Selected
    ''' setter.
    ''' </summary>
    Public Sub SelectedAll(Optional Bool As Boolean = True)
        If Bool = False Then
            For Each item As ImageListItem In DisplayedItems
                If item.Selected Then
                    item.Selected = False
                End If
            Next
            SelectedItems.Clear()
        Else
            For Each item As ImageListItem In DisplayedItems
                If item.Selected Then
                    item.Selected = False
                End If
            Next
            SelectedItems.Clear()

            For Each item As ImageListItem In DisplayedItems
                If item.Selected = False Then
                    item.Selected = True
                End If
            Next

        End If

    End Sub
    ''' <summary>
    ''' Rebuilds the displayed order from scratch: it clears the selection and both display lists,
    ''' then fills them again from Items sorted by date and file name.
    ''' </summary>
    Public Sub Sort()

        IL.Children.Clear()
        For Each item As ImageListItem In Items
            If item.Selected Then
                item.Selected = False
            End If
        Next
        SelectedItems.Clear()
        DisplayedItems.Clear()
        DisplayedItems2.Clear()
        LastSelectedID = -1
        Offset = 0

        ' Items itself is not reordered, which keeps each item's ID equal to its index in Items.
        ' Ties on ImageDate are broken by the file name without its folder, both in descending
        ' order.
        Dim q = From s In Items
            Order By s.ImageInfo.ImageDate Descending, IO.Path.GetFileName(s.FileName) Descending
            Select s

        For Each item2 In q
            ' Without delayed reading, every card is placed into IL at once; otherwise
            ' SetDisplayItem2 places them batch by batch.
            If UseDelayPictureReadFlg = False Then
                DisplayedItems2.Add(item2)
                IL.Children.Add(item2.B)
            End If

            DisplayedItems.Add(item2)
        Next
        If UseDelayPictureReadFlg = True Then
            SetDisplayItem2()
        End If

        SetThumbnail()

    End Sub

    ''' <summary>
    ''' Appends batches of AddItemCount cards from DisplayedItems to DisplayedItems2 and IL. It
    ''' stops when everything is placed or the scroll viewer reports scrollable height, so there is
    ''' room to scroll and Scl_ScrollChanged can load the rest.
    ''' </summary>
    Public Sub SetDisplayItem2()
        Dim ZantaiCount As Integer = 0
        Dim FreeFlg As Boolean = False
        Do Until FreeFlg
            ZantaiCount = DisplayedItems.Count
            ' For example, with 100 items and a batch of 30, passes add indexes 0-29, 30-59 and
            ' 60-89. On the fourth pass 90+30 is not below 100, so the end is capped at 100,
            ' indexes 90-99 are added and the loop ends.
            If DisplayedItems2.Count + AddItemCount < ZantaiCount Then
                ZantaiCount = DisplayedItems2.Count + AddItemCount
            Else
                FreeFlg = True
            End If

            For L As Integer = DisplayedItems2.Count To ZantaiCount - 1
                DisplayedItems2.Add(DisplayedItems(L))
                IL.Children.Add(DisplayedItems(L).B)
            Next
            If Scl.ScrollableHeight > 0 Then
                FreeFlg = True
            End If

        Loop

        If NotAction = False Then
            SetThumbnail()
        End If

    End Sub
    ''' <summary>
    ''' Builds a card for one image but does not put it into IL or the display lists; Sort does
    ''' that. Items whose ImageInfomation is marked not visible are skipped entirely and get no ID.
    ''' </summary>
    Public Sub Add(FileName As String, II As ImageInfomation, Optional TrueILHeight As Integer = 0, Optional SmallThumImage As BitmapImage = Nothing)
        If II.Visible = False Then
            Return
        End If
        ' The ID is taken before the item is appended, so it equals the item's index in Items.
        Dim i As Integer = Items.Count
        Dim G As New Grid
        Dim IT As New ImageListItem


        Dim C1 As New ColumnDefinition
        Dim R1 As New RowDefinition
        Dim R2 As New RowDefinition
        Dim R3 As New RowDefinition
        Dim MainBor As New Border
        Dim Bt As New Button
        Dim Im As New Image
        Dim Tb As New TextBlock
        Dim Tbb As TextBlock = Nothing
        Dim Rec As Rectangle = Nothing

        Bt.FocusVisualStyle = Nothing
        AddHandler Bt.Click, AddressOf Image_Click
        AddHandler Bt.TouchDown, AddressOf Image_Touch
        AddHandler Bt.MouseDown, AddressOf Image_MouseDown
        AddHandler Bt.MouseDoubleClick, AddressOf ImageDblClick
        AddHandler Bt.PreviewMouseDown, AddressOf Image_PreviewMouseDown
        AddHandler Bt.PreviewMouseMove, AddressOf Image_PreviewMouseMove


        IT.MainBorder = MainBor
        IT.Button = Bt
        IT.ID = i
        IT.Owner = Me
        IT.B = MainBor
        IT.ImageInfo = II
        IT.Image = Im
        IT.SmallThumbnailImage = SmallThumImage
        IT.BigThumbnailImage = Nothing
        IT.TB = Tb

        IT.TB2 = Tbb
        IT.Rec = Rec
        MainBor.Name = "I" & i
        MainBor.Tag = i
        If ShadowMode Then
            MainBor.Effect = FindResource("BorderEffect")
        End If
        MainBor.CornerRadius = New CornerRadius(2)

        MainBor.BorderBrush = FindResource("BorderColor")
        MainBor.BorderThickness = New Thickness(1)
        ' A TrueILHeight of 0 means the control's ItemHeight is used, converted to Integer.
        If TrueILHeight = 0 Then
            TrueILHeight = _ItemHeight
        End If
        ' The width follows the stored thumbnail ratio plus 16, for example a height of 120 with a
        ' 90-high, 120-wide thumbnail gives 120/90*120+16 = 176.
        MainBor.Width = TrueILHeight / II.ThumHeight * II.ThumWidth + 16
        If BikoHyojiMode Then
            MainBor.Height = TrueILHeight + 40 + 25
        Else
            MainBor.Height = TrueILHeight + 40
        End If

        MainBor.Margin = New Thickness(0, 0, 8, 20)

        MainBor.Background = Brushes.White

        MainBor.Child = G
        ' Row 0 takes the remaining height for the image button, row 1 is 25 for the date, and row
        ' 2, used only when BikoHyojiMode is on, is 25 for the Biko text. This matches the +40 and
        ' +25 in the card height.
        R2.Height = New GridLength(25)
        R3.Height = New GridLength(25)

        G.ShowGridLines = False
        G.ColumnDefinitions.Add(C1)
        G.RowDefinitions.Add(R1)
        G.RowDefinitions.Add(R2)
        If BikoHyojiMode Then
            Tbb = New TextBlock
            IT.TB2 = Tbb
            G.RowDefinitions.Add(R3)


            Grid.SetColumn(Tbb, 0)
            Grid.SetRow(Tbb, 2)
            Tbb.Style = FindResource("TBStyle")

            Tbb.Text = IT.ImageInfo.Biko
            G.Children.Add(Tbb)
        End If


        Bt.Style = FindResource("ButtonStyle")
        Im.Source = IT.SmallThumbnailImage
        Bt.Content = Im
        Bt.Tag = IT

        Grid.SetColumn(Bt, 0)
        Grid.SetRow(Bt, 0)


        Tb.Style = FindResource("TBStyle")
        ' The date label uses the "yy/M/d" custom format: a two-digit year, month and day without
        ' leading zeros, with the culture's date separator.
        Tb.Text = IT.ImageInfo.ImageDate.ToString("yy/M/d")

        Grid.SetColumn(Tb, 0)
        Grid.SetRow(Tb, 1)

        G.Children.Add(Bt)
        G.Children.Add(Tb)

        ' A 10x10 gray square in the top-left corner of the image cell is shown only when
        ' FusenHyojiMode is on and the image has at least one Fusen entry.
        If FusenHyojiMode AndAlso II.Fusen IsNot Nothing AndAlso II.Fusen.Count > 0 Then
            Rec = New Rectangle
            Rec.Fill = New SolidColorBrush(Colors.Gray)
            Rec.Width = 10
            Rec.Height = 10
            Grid.SetColumn(Rec, 0)
            Grid.SetRow(Rec, 0)
            Rec.VerticalAlignment = VerticalAlignment.Top
            Rec.HorizontalAlignment = HorizontalAlignment.Left
            G.Children.Add(Rec)
        End If

        IT.FileName = FileName

        ' The type filter is applied before the item joins Items, so a card of a hidden type
        ' starts collapsed.
        VisibleChangeSolo(IT)
        Items.Add(IT)

    End Sub
    ''' <summary>
    ''' Adds a card for a bare file with no stored image information and shows it immediately. The
    ''' card is appended to Items, IL and both display lists without sorting and without applying
    ''' the type filter, and it gets no double-click handler.
    ''' </summary>
    Public Sub Add(FileName As String)

        Dim i As Integer = Items.Count


        Dim G As New Grid
        Dim IT As New ImageListItem


        Dim C1 As New ColumnDefinition
        Dim R1 As New RowDefinition
        Dim R2 As New RowDefinition
        Dim MainBor As New Border
        Dim Bt As New Button
        Dim Im As New Image
        Dim Tb As New TextBlock

        ' This overload always lays cards out at a fixed height of 120, whatever ItemHeight is.
        Dim ItemHeight As Integer = 120

        ' Placeholder information typed as Other, so the EtcVisible flag governs this card in
        ' later VisibleChange passes.
        Dim I2 As New ImageInfomation
        I2.ExeID = ExeIDEnum.Other
        I2.ImageType = ImageTypeEnum.Other
        I2.SchemaFlg = 1

        AddHandler Bt.Click, AddressOf Image_Click
        AddHandler Bt.TouchDown, AddressOf Image_Touch
        AddHandler Bt.MouseDown, AddressOf Image_MouseDown
        AddHandler Bt.PreviewMouseDown, AddressOf Image_PreviewMouseDown
        AddHandler Bt.PreviewMouseMove, AddressOf Image_PreviewMouseMove

        ' The thumbnail embedded in the file's EXIF data is preferred; if none is returned, the
        ' image is read from the file and scaled to the 120 height.
        Dim Thu As BitmapImage = Functions.ReadThumbnailFromExifByImage(FileName)
        If Thu Is Nothing Then
            Thu = New BitmapImage
            ReadThumBitmapImageFromStream(Thu, FileName, ItemHeight)
        End If

        IT.MainBorder = MainBor
        IT.Button = Bt
        IT.ID = i
        IT.Owner = Me
        IT.B = MainBor
        IT.Image = Im
        IT.SmallThumbnailImage = Thu
        IT.TB = Tb
        IT.ImageInfo = I2
        IT.NewFlg = True

        MainBor.Name = "I" & i
        MainBor.Tag = i
        If ShadowMode Then
            MainBor.Effect = FindResource("BorderEffect")
        End If
        MainBor.CornerRadius = New CornerRadius(2)

        MainBor.BorderBrush = FindResource("BorderColor")
        MainBor.BorderThickness = New Thickness(1)

        ' Uses the bitmap's Width and Height in device-independent units, unlike the ItemHeight
        ' setter, which uses pixel sizes.
        MainBor.Width = ItemHeight / Thu.Height * Thu.Width + 16
        MainBor.Height = ItemHeight + 40
        MainBor.Margin = New Thickness(0, 0, 8, 20)

        MainBor.Background = Brushes.White

        MainBor.Child = G
        R2.Height = New GridLength(25)

        G.ShowGridLines = False
        G.ColumnDefinitions.Add(C1)
        G.RowDefinitions.Add(R1)
        G.RowDefinitions.Add(R2)

        Bt.Style = FindResource("ButtonStyle")
        Im.Source = IT.SmallThumbnailImage
        Bt.Content = Im
        Bt.Tag = IT

        Grid.SetColumn(Bt, 0)
        Grid.SetRow(Bt, 0)


        Tb.Style = FindResource("TBStyle")
        Tb.Text = IO.Path.GetFileNameWithoutExtension(FileName)

        Grid.SetColumn(Tb, 0)
        Grid.SetRow(Tb, 1)

        G.Children.Add(Bt)
        G.Children.Add(Tb)
        IT.FileName = FileName

        Items.Add(IT)
        IL.Children.Add(IT.B)
        DisplayedItems.Add(IT)

        DisplayedItems2.Add(IT)

    End Sub

    ''' <summary>
    ''' A double-click hands the card's item, taken from the button's Tag, to MWindow.ImageSearch.
    ''' </summary>
    Private Sub ImageDblClick(sender As Object, e As MouseButtonEventArgs)
        MWindow.ImageSearch(CType(CType(sender, Button).Tag, ImageListItem))

    End Sub


    ''' <summary>
    ''' Resets the list to its empty state, including the one-shot large-thumbnail guard and the
    ''' selection anchor, so the next Add starts again at ID 0.
    ''' </summary>
    Public Sub Clear()

        IL.Children.Clear()
        Items.Clear()
        SelectedItems.Clear()
        DisplayedItems.Clear()
        DisplayedItems2.Clear()
        _BigThumFlg = False
        Offset = 0
        LastSelectedID = -1
    End Sub

    ''' <summary>
    ''' Set by ChangeThumbnail, or by SetThumbnail when ItemHeight exceeds 200, and cleared only by
    ''' Clear. While set, ChangeThumbnail does nothing.
    ''' </summary>
    Private _BigThumFlg As Boolean = False

    ''' <summary>
    ''' Runs at most once between Clears. It is skipped when NotAction is set or when more items are
    ''' displayed than the registry value PICTURE_THUM_MAX_COUNT allows.
    ''' </summary>
    Public Sub ChangeThumbnail()
        If _BigThumFlg = True Then
            Return
        End If
        If NotAction Then
            Return

        End If
        If DisplayedItems.Count > gr.regkey.GetValue("PICTURE_THUM_MAX_COUNT") Then
            Return

        End If
        _BigThumFlg = True
        Priority = DispatcherPriority.ApplicationIdle
        ' Queues a load for every item at ApplicationIdle. Parallel.ForEach only posts dispatcher
        ' calls, so the loading itself runs on the UI thread.
        Parallel.ForEach(Items, AddressOf SetThumnailImageInvoke)
    End Sub

    ''' <summary>
    ''' Queues thumbnail loads at Input priority for the cards already placed into DisplayedItems2.
    ''' It does nothing when there are no items or NotAction is set.
    ''' </summary>
    Public Sub SetThumbnail()
        If Items.Count = 0 Then
            Return
        End If
        If NotAction Then
            Return

        End If

        If ItemHeight > 200 Then
            _BigThumFlg = True
        End If
        Priority = DispatcherPriority.Input
        Parallel.ForEach(DisplayedItems2, AddressOf SetThumnailImageInvoke)
    End Sub

    ''' <summary>
    ''' Shared with SetThumnailImageInvoke, which reads it when posting. Each caller therefore sets
    ''' it immediately before its ForEach, and every post in that run uses the caller's priority.
    ''' </summary>
    Private Priority As DispatcherPriority = DispatcherPriority.Input

    ''' <summary>
    ''' Set after a touch so that the Click which follows is ignored once by Image_Click. Cleared by
    ''' that click, by a left-button release on the control, or after a drag ends.
    ''' </summary>
    Private TouchMode As Boolean = False
    ''' <summary>
    ''' Doubles the sizes of the template's scroll bars. Each call doubles them again, and a bar is
    ''' skipped when the template does not contain it.
    ''' </summary>
    Public Sub TouchModeChange()
        Dim s As ScrollBar = Scl.Template.FindName("PART_VerticalScrollBar", Scl)
        If s IsNot Nothing Then
            s.Width = s.Width * 2
        End If
        Dim s2 As ScrollBar = Scl.Template.FindName("PART_HorizontalScrollBar", Scl)
        If s2 IsNot Nothing Then
            s2.Height = s2.Height * 2
        End If

    End Sub

    ''' <summary>
    ''' A right-button press selects the card without toggling it and makes it the Shift-range
    ''' anchor.
    ''' </summary>
    Private Sub Image_MouseDown(sender As Object, e As MouseButtonEventArgs)

        Dim II As ImageListItem = CType(CType(sender, Button).Tag, ImageListItem)
        If e.RightButton = MouseButtonState.Pressed Then
            II.Selected = True
            LastSelectedID = II.ID
        End If


    End Sub
    ''' <summary>
    ''' Position, relative to the window root, where the left button went down; it is the reference
    ''' for the drag-distance test.
    ''' </summary>
    Private startpoint As Point



    ''' <summary>
    ''' Handles a click on a card by toggling its selection or, with Shift in MouseShiftMode,
    ''' selecting a range, and then raises ImageClick. Clicks are ignored in PrintMode and right
    ''' after a touch.
    ''' </summary>
    Private Sub Image_Click(sender As Object, e As RoutedEventArgs)
        If TouchMode Then
            TouchMode = False
            Return
        End If

        If PrintMode Then
            Return
        End If

        Dim II As ImageListItem = CType(CType(sender, Button).Tag, ImageListItem)

        ' Range selection applies only when MouseShiftMode is on and Shift is held; in every other
        ' case the click toggles the single card.
        If MouseShiftMode Then
            If Keyboard.Modifiers And ModifierKeys.Shift Then
                If LastSelectedID = -1 Then
                    If II.Selected Then
                        II.Selected = False

                    Else
                        II.Selected = True
                        LastSelectedID = II.ID
                    End If

                Else
                    ' The range runs over DisplayedItems positions between the anchor and the
                    ' clicked card. For example, with the anchor at position 7 and a click at
                    ' position 3, positions 3 to 7 are selected. The anchor stays where it was,
                    ' and cards outside the range keep their state.
                    Dim Sid, Eid As Integer
                    Dim Aid As Integer = DisplayedItems.IndexOf(Items(LastSelectedID))
                    Dim Cid As Integer = DisplayedItems.IndexOf(II)
                    If Aid > Cid Then
                        Eid = Aid
                        Sid = Cid
                    Else
                        Sid = Aid
                        Eid = Cid
                    End If

                    ' Only visible cards in the range are selected, so collapsed types are
                    ' skipped.
                    For i As Integer = Sid To Eid
                        If DisplayedItems(i).MainBorder.Visibility = Visibility.Visible Then
                            DisplayedItems(i).Selected = True
                        End If
                    Next
                End If

            Else
                If II.Selected Then
                    II.Selected = False

                Else
                    II.Selected = True
                    LastSelectedID = II.ID

                End If

            End If
        Else

            ' Deselecting leaves LastSelectedID unchanged; only selecting moves the anchor.
            If II.Selected Then
                II.Selected = False

            Else
                II.Selected = True
                LastSelectedID = II.ID

            End If
        End If
        ' The original button is passed on as sender, so handlers can read the item from its Tag.
        RaiseEvent ImageClick(sender, e)
    End Sub

    ''' <summary>
    ''' Cleared on each qualifying mouse press, so at most one drag starts per press.
    ''' </summary>
    Dim dobject As DataObject
    Dim Offset As Double = 0
    ''' <summary>
    ''' In DragMode, starts a copy drag once the pointer has moved past the system drag threshold
    ''' from startpoint while the left button is down, or after a touch.
    ''' </summary>
    Private Sub Image_PreviewMouseMove(sender As Object, e As MouseEventArgs)
        If DragMode = False Then
            Return
        End If

        Dim mousePos As System.Windows.Point = e.GetPosition(Nothing)
        Dim I As Button = CType(sender, Button)
        Dim diff As Vector = startpoint - mousePos
        ' Or is used rather than OrElse, so both conditions in each group are always evaluated.
        If (e.LeftButton = MouseButtonState.Pressed Or TouchMode) AndAlso (Math.Abs(diff.X) > SystemParameters.MinimumHorizontalDragDistance Or Math.Abs(diff.Y) > SystemParameters.MinimumVerticalDragDistance) Then
            Dim II As ImageListItem = CType(I.Tag, ImageListItem)
            If II.Selected = False Then
                II.Selected = True
            End If
            If dobject Is Nothing Then
                dobject = New DataObject("ImageItem", CType(sender, Button))
                ' The drag data uses the "ImageItem" format and carries the Button, whose Tag
                ' holds the item. DoDragDrop returns only when the drop finishes.
                Dim ReturnStatus = DragDrop.DoDragDrop(I, dobject, DragDropEffects.Copy)
                If (ReturnStatus = DragDropEffects.None) Or (ReturnStatus = DragDropEffects.Copy) Then
                    TouchMode = False
                End If
            End If

        End If

    End Sub
    ''' <summary>
    ''' Only in PrintMode or DragMode does a left press clear the whole selection and record the
    ''' drag start point. Moving afterwards then drags just the card under the pointer, which
    ''' PreviewMouseMove selects.
    ''' </summary>
    Private Sub Image_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs)
        If PrintMode = False And DragMode = False Then
            Return
        End If
        If e.LeftButton = MouseButtonState.Pressed Then
            SelectedAll(False)

            Dim I As Button = CType(sender, Button)
            startpoint = e.GetPosition(Nothing)

        End If
        dobject = Nothing

    End Sub

    ''' <summary>
    ''' Any left-button release that reaches the control clears the selection and the touch flag.
    ''' </summary>
    Private Sub NImageList_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Me.MouseLeftButtonUp
        SelectedAll(False)
        TouchMode = False

    End Sub
    ''' <summary>
    ''' A touch clears the whole selection and then toggles the touched card. In DragMode it also
    ''' calls CmdEdit_Click on MWindow with CmdSelect and starts a drag at once, without a distance
    ''' threshold.
    ''' </summary>
    Private Sub Image_Touch(sender As Object, e As TouchEventArgs)
        If PrintMode Then
            Return
        End If

        Dim I As Button = CType(sender, Button)
        Dim item As ImageListItem = CType(I.Tag, ImageListItem)

        SelectedAll(False)
        If item.Selected Then
            item.Selected = False

        Else
            item.Selected = True
            LastSelectedID = item.ID
        End If
        If DragMode Then
            MWindow.CmdEdit_Click(MWindow.CmdSelect, Nothing)
            If item.Selected = False Then
                item.Selected = True
            End If
            Dim TouchDobject As New DataObject("ImageItem", I)

            ' As with mouse drags, the data is the Button in the "ImageItem" format, and the call
            ' blocks until the drop ends.
            Dim ReturnStatus = DragDrop.DoDragDrop(I, TouchDobject, DragDropEffects.Copy)
            If (ReturnStatus = DragDropEffects.None) Or (ReturnStatus = DragDropEffects.Copy) Then
                TouchMode = False
            End If
        End If

        ' Set last so that the Click raised for this touch is swallowed by Image_Click. Marking
        ' the event handled keeps it from bubbling to NImageList_TouchDown, which would clear the
        ' selection just made.
        TouchMode = True
        e.Handled = True

    End Sub

    ''' <summary>
    ''' A touch on the control that no card handled clears the selection.
    ''' </summary>
    Private Sub NImageList_TouchDown(sender As Object, e As TouchEventArgs) Handles Me.TouchDown
        SelectedAll(False)

    End Sub

    ''' <summary>
    ''' Posts the load to the application dispatcher because it touches WPF controls, which must be
    ''' changed on the UI thread.
    ''' </summary>
    Private Sub SetThumnailImageInvoke(item As ImageListItem)
        Application.Current.Dispatcher.BeginInvoke(New Action(Sub() SetThumbnailImage(item)), Priority)
    End Sub

    ''' <summary>
    ''' Loads and shows one card's small thumbnail, but only if the card is visible and already
    ''' placed in DisplayedItems2. Any exception is swallowed, so a bad file leaves just that card
    ''' unchanged.
    ''' </summary>
    Public Sub SetThumbnailImage(item As ImageListItem)
        Try

            If item.MainBorder.Visibility = Visibility.Visible AndAlso DisplayedItems2.IndexOf(item) > -1 Then
                Dim S As String = MakeThumbnail.GetThumFileName(item.FileName)
                Dim B As BitmapImage = New BitmapImage
                ' A thumbnail is read from disk only once per item. If the thumbnail file cannot
                ' be read, noimage.jpg from the application folder is used instead.
                If item.SmallThumbnailImage Is Nothing Then
                    If ReadBitmapImageFromStream(B, S) = False Then
                        B = New BitmapImage
                        ReadBitmapImageFromStream(B, GetFullPath(gr.GetApplicationFolder, "noimage.jpg"))
                    End If
                    item.SmallThumbnailImage = B

                End If

                ' The source is replaced only when it is unset or its UriSource is a different Uri
                ' reference, which avoids reassigning the same bitmap on repeated passes.
                If item.Image.Source Is Nothing OrElse CType(item.Image.Source, BitmapImage).UriSource IsNot item.SmallThumbnailImage.UriSource Then
                    item.Image.Source = item.SmallThumbnailImage
                    item.MainBorder.Width = ItemHeight / B.PixelHeight * B.PixelWidth + 16

                End If

            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Links one image's data to the controls of its card. B and MainBorder refer to the same
    ''' Border. Selected needs Owner, MainBorder and TB to be set, because its setter uses them.
    ''' </summary>
    Public Class ImageListItem
        Public Sub New()

        End Sub

        Public Property Owner As NImageList
        ''' <summary>
        ''' Index of this item in the owner's Items list when it was added.
        ''' </summary>
        Public Property ID As Integer

        Public Property ImageInfo As ImageInfomation
        Public Property MainBorder As Border
        Public Property SubBorder As Border
        Public Property SmallThumbnailImage As BitmapImage

        Public Property BigThumbnailImage As BitmapImage

        Public Property Image As Image
        Public Property Button As Button
        Public Property FileName As String


        Public Property B As Border
        Public Property TB As TextBlock
        Public Property TB2 As TextBlock
        Public Property Rec As Rectangle
        Public Property NewFlg As Boolean = False
        Private _Selected As Boolean = False
        ''' <summary>
        ''' Setting the value restyles the card from the owner's BgColor2/ForeColor2 or
        ''' BgColor/ForeColor resources and adds or removes the item in the owner's SelectedItems.
        ''' </summary>
        Public Property Selected As Boolean
            Get
                Return _Selected
            End Get
            Set(value As Boolean)
                _Selected = value
                If value Then
                    MainBorder.Background = Owner.FindResource("BgColor2")
                    TB.Foreground = Owner.FindResource("ForeColor2")
                    If TB2 IsNot Nothing Then
                        TB2.Foreground = Owner.FindResource("ForeColor2")
                    End If

                    ' The IndexOf check keeps SelectedItems free of duplicates when an already
                    ' selected item is selected again.
                    If Owner.SelectedItems.IndexOf(Me) < 0 Then
                        Owner.SelectedItems.Add(Me)
                    End If

                Else
                    MainBorder.Background = Owner.FindResource("BgColor")
                    TB.Foreground = Owner.FindResource("ForeColor")
                    If TB2 IsNot Nothing Then
                        TB2.Foreground = Owner.FindResource("ForeColor")
                    End If

                    Owner.SelectedItems.Remove(Me)
                End If
            End Set
        End Property


    End Class

    Public Enum SelectedModeENum
        [Single]
        Multi
    End Enum

    ''' <summary>
    ''' With delayed reading on, reaching the bottom of the scroll range appends the next batch of
    ''' cards and queues their thumbnails. It does nothing at offset 0 or once every displayed item
    ''' is placed.
    ''' </summary>
    Private Sub Scl_ScrollChanged(sender As Object, e As ScrollChangedEventArgs) Handles Scl.ScrollChanged
        If UseDelayPictureReadFlg = False OrElse NotAction Then
            Return
        End If
        If Scl.VerticalOffset <= 0 OrElse Scl.VerticalOffset <> Scl.ScrollableHeight Then
            Return
        End If
        If DisplayedItems.Count = DisplayedItems2.Count Then
            Return

        End If

        Dim ZantaiCount As Integer = DisplayedItems.Count


        ' For example, with 50 displayed, 30 placed and a batch of 30, 60 is not below 50, so the
        ' end stays at 50 and indexes 30-49 are added.
        If DisplayedItems2.Count + AddItemCount < ZantaiCount Then
            ZantaiCount = DisplayedItems2.Count + AddItemCount
        End If

        For L As Integer = DisplayedItems2.Count To ZantaiCount - 1
            DisplayedItems2.Add(DisplayedItems(L))
            IL.Children.Add(DisplayedItems(L).B)
        Next

        SetThumbnail()

    End Sub


End Class
