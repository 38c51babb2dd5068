' Shows a patient's pictures as a list of bordered thumbnail tiles. The tiles can be filtered by
' date and picture type, sorted, selected with mouse, keyboard and touch, and acted on from a
' context menu: delete, export, print, properties, and moving to another patient. Items is the
' master collection. DisplayedItems holds the same items in the order last placed into IL, and
' each tile's Selected setter keeps SelectedItems in step. Thumbnails load lazily on the UI
' dispatcher and are sized from ItemHeight. ChangeThumbnail, ThreadPoolWorkItem and TimerCheck run
' in that order to prepare the large thumbnails in the background and then swap them in.
Imports Leadtools.Codecs
Imports Leadtools
Imports System
Imports System.IO
Imports System.Text
Imports System.ComponentModel
Imports System.Management
Imports System.Data
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.ServiceModel
Imports System.Windows.Threading

Partial Public Class NImageList
    Inherits UserControl

    ''' <summary>
    ''' Tile height in device-independent units. Setting it resizes every tile that already has a
    ''' picture so its width keeps the picture's aspect ratio. Tiles still without a picture keep
    ''' their width until a thumbnail loader sets it.
    ''' </summary>
    Public Property ItemHeight As Double
        Get
            Return _ItemHeight
        End Get
        Set(value As Double)
            _ItemHeight = value
            'イメージ一覧の設定を更新
            For ii As Integer = 0 To Items.Count - 1
                Dim item As ImageListItem = Items(ii)
                If item.Image.Source IsNot Nothing Then
                    ' Width is the height scaled by the picture's pixel aspect ratio, plus 16 for
                    ' padding. Height adds 40 for the caption row and padding. Example: ItemHeight
                    ' 120 and a 160x120 picture give a width of 120/120*160+16 = 176 and a height
                    ' of 160.
                    item.MainBorder.Width = ((_ItemHeight) / (CType(item.Image.Source, BitmapImage).PixelHeight)) * (CType(item.Image.Source, BitmapImage).PixelWidth) + 16
                    item.MainBorder.Height = _ItemHeight + 40
                End If
            Next
        End Set
    End Property
    Private _ItemHeight As Double

    'タッチ操作のときVerticalAlignment="Top"のスライドを有効にするか？
    Public Property ScrollMode As Boolean
        Get
            Return _ScrollMode
        End Get
        Set(value As Boolean)
            _ScrollMode = value

            ' With ScrollMode on, touch goes to Scl's panning in the direction set by
            ' HorizonalMode, and IL stops receiving manipulation events. With it off, IL gets the
            ' manipulation events that IL_ManipulationDelta turns into scrolling and pinch zoom,
            ' and Scl does not pan.
            If _ScrollMode = True Then
                IL.IsManipulationEnabled = False

                If Me._HorizonalMode = True Then
                    Me.Scl.PanningMode = PanningMode.HorizontalFirst
                Else
                    Me.Scl.PanningMode = PanningMode.VerticalFirst
                End If
            Else
                IL.IsManipulationEnabled = True
                Me.Scl.PanningMode = PanningMode.None
            End If
        End Set
    End Property
    Private _ScrollMode As Boolean = False

    ''' <summary>
    ''' Write-only. Assigning a value re-sorts at once, which also clears the selection and rebuilds
    ''' IL. Sort() later reuses the stored order.
    ''' </summary>
    Public WriteOnly Property SortOrder As SortOrderEnum
        Set(value As SortOrderEnum)
            _SortOrder = value
            If _SortOrder = SortOrderEnum.Date Then
                Me.SortByDate()
            Else
                Me.SortByKind()
            End If
        End Set
    End Property
    Private _SortOrder As SortOrderEnum = SortOrderEnum.Date

    Public Enum SortOrderEnum
        [Date] = 0
        Kind = 1
    End Enum

    ''' <summary>
    ''' When False, only pictures whose ImageDate equals Hyojibi are shown. When True, the date
    ''' filter is dropped, or limited by BS.PictureAllYear as applied in VisibleChangeSolo. Every
    ''' set re-filters all items.
    ''' </summary>
    Public Property DateAll As Boolean
        Get
            Return _DateAll
        End Get
        Set(value As Boolean)
            _DateAll = value
            VisibleChange()
        End Set
    End Property
    Private _DateAll As Boolean
    ''' <summary>
    ''' Date used by the single-day filter when DateAll is False. The comparison is an exact Date
    ''' equality, so a time part must match as well.
    ''' </summary>
    Public Property Hyojibi As Date
        Get
            Return _Hyojibi
        End Get
        Set(value As Date)
            _Hyojibi = value
            'イメージ一覧の設定を更新
            VisibleChange()
        End Set
    End Property
    Private _Hyojibi As Date

    ''' <summary>
    ''' Switches which scroll bar Scl shows. The panning direction is changed only when ScrollMode
    ''' is already on, so setting the two in either order gives the same result.
    ''' </summary>
    Public Property HorizonalMode As Boolean
        Get
            Return _HorizonalMode
        End Get
        Set(value As Boolean)
            _HorizonalMode = value
            If value = True Then
                Me.Scl.VerticalScrollBarVisibility = ScrollBarVisibility.Disabled
                Me.Scl.HorizontalScrollBarVisibility = ScrollBarVisibility.Auto
                If Me._ScrollMode = True Then
                    Me.Scl.PanningMode = PanningMode.HorizontalFirst
                End If
            Else
                Me.Scl.VerticalScrollBarVisibility = ScrollBarVisibility.Auto
                Me.Scl.HorizontalScrollBarVisibility = ScrollBarVisibility.Disabled
                If Me._ScrollMode = True Then
                    Me.Scl.PanningMode = PanningMode.VerticalFirst
                End If
            End If


        End Set

    End Property
    Private _HorizonalMode As Boolean

    ''' <summary>
    ''' Each per-type visibility flag below re-filters every item and then loads thumbnails for the
    ''' items that became visible. All default to True.
    ''' </summary>
    Public Property PanoVisible As Boolean
        Get
            Return _PanoVisible
        End Get
        Set(value As Boolean)
            _PanoVisible = value
            'イメージ一覧の設定を更新
            VisibleChange()
        End Set
    End Property
    Private _PanoVisible As Boolean = True

    Public Property IntraOralVisible As Boolean
        Get

            Return _IntraOralVisible
        End Get
        Set(value As Boolean)
            _IntraOralVisible = value
            'イメージ一覧の設定を更新
            VisibleChange()
        End Set
    End Property
    Private _IntraOralVisible As Boolean = True

    Public Property CTVisible As Boolean
        Get
            Return _CTVisible
        End Get
        Set(value As Boolean)
            _CTVisible = value
            'イメージ一覧の設定を更新
            VisibleChange()
        End Set
    End Property
    Private _CTVisible As Boolean = True

    Public Property CephaloVisible As Boolean
        Get
            Return _CephaloVisible
        End Get
        Set(value As Boolean)
            _CephaloVisible = value
            'イメージ一覧の設定を更新
            VisibleChange()
        End Set
    End Property
    Private _CephaloVisible As Boolean = True

    Public Property DentalVisible As Boolean
        Get
            Return _DentalVisible
        End Get
        Set(value As Boolean)
            _DentalVisible = value
            'イメージ一覧の設定を更新
            VisibleChange()
        End Set
    End Property
    Private _DentalVisible As Boolean = True


    Public Property ClinicalVisible As Boolean
        Get
            Return _ClinicalVisible
        End Get
        Set(value As Boolean)
            _ClinicalVisible = value
            'イメージ一覧の設定を更新
            VisibleChange()
        End Set
    End Property
    Private _ClinicalVisible As Boolean = True

    Public Property VideoVisible As Boolean
        Get
            Return _VideoVisible
        End Get
        Set(value As Boolean)
            _VideoVisible = value
            'イメージ一覧の設定を更新
            VisibleChange()
        End Set
    End Property
    Private _VideoVisible As Boolean = True

    Public Property EtcVisible As Boolean
        Get
            Return _EtcVisible
        End Get
        Set(value As Boolean)
            _EtcVisible = value
            'イメージ一覧の設定を更新
            VisibleChange()
        End Set
    End Property
    Private _EtcVisible As Boolean = True


    Public Property SetPictureVisible As Boolean
        Get
            Return _SetPictureVisible
        End Get
        Set(value As Boolean)
            _SetPictureVisible = value
            'イメージ一覧の設定を更新
            VisibleChange()
        End Set
    End Property
    Private _SetPictureVisible As Boolean = True


    Public Property BS As BaseSettingInfo
        Get
            Return _BS
        End Get
        Set(value As BaseSettingInfo)
            _BS = value
        End Set
    End Property
    Private _BS As BaseSettingInfo

    Public Property gr As GlobalRegistry
        Get
            Return _gr
        End Get
        Set(value As GlobalRegistry)
            _gr = value
        End Set
    End Property
    Private _gr As GlobalRegistry

    Public Property MWindow As MainWindow
        Get
            Return _MWindow
        End Get
        Set(value As MainWindow)
            _MWindow = value
        End Set
    End Property
    Private _MWindow As MainWindow


    ''' <summary>
    ''' Patient number of the list being shown. Delete uses it for the trash folder and the log
    ''' line, print passes it to the helper programs, and patient move treats it as the source
    ''' patient.
    ''' </summary>
    Public Property KaruteNo As String
        Get
            Return _KaruteNo
        End Get
        Set(value As String)
            _KaruteNo = value
        End Set
    End Property
    Private _KaruteNo As String

    ''' <summary>
    ''' Trueなら印刷登録画面用として動作する
    ''' </summary>
    Public Property PrintMode As Boolean = False

    ''' <summary>
    ''' 写真に影を付ける
    ''' </summary>
    Public Property ShadowMode As Boolean = False


    ''' <summary>
    ''' 選択モード（編集モードならシングルセレクト）
    ''' </summary>
    Public Property SelectedMode As SelectedModeENum = SelectedModeENum.Multi

    ''' <summary>
    ''' When True, Shift+click selects a range from the anchor in LastSelectedID. When False, every
    ''' click only toggles the clicked item.
    ''' </summary>
    Public Property MouseShiftMode As Boolean = False
    ''' <summary>
    ''' Enables drag-and-drop of tiles from Image_PreviewMouseMove. Also makes
    ''' Image_PreviewMouseDown record the drag start point, and makes a touch always leave the item
    ''' selected.
    ''' </summary>
    Public Property DragMode As Boolean = False

    Public Enum SelectedModeENum
        [Single] = 0
        Multi = 1
    End Enum

    ''' <summary>
    ''' Every loaded item, in the order added or renumbered. Each item's ID is expected to equal its
    ''' index here, and the shift-click anchor lookup and the renumbering after delete and move both
    ''' depend on that.
    ''' </summary>
    Public Property Items As List(Of ImageListItem) = New List(Of ImageListItem)
    ''' <summary>
    ''' Kept in step by ImageListItem.Selected. Code should change selection through that setter
    ''' rather than edit this list directly, except for the Clear calls that follow a full deselect.
    ''' </summary>
    Public Property SelectedItems As List(Of ImageListItem) = New List(Of ImageListItem)
    ''' <summary>
    ''' Items in the order they were last placed into IL by a sort. Range selection and SelectedAll
    ''' work on this list, so items added after the last sort are not reached by them.
    ''' </summary>
    Public Property DisplayedItems As List(Of ImageListItem) = New List(Of ImageListItem)

    ''' <summary>
    ''' ID of the last item selected by click or touch, used as the shift-click anchor. -1 means no
    ''' anchor, and sorting, clearing, delete and move reset it to -1.
    ''' </summary>
    Public Property LastSelectedID As Integer
    ''' <summary>
    ''' When True, SetThumbnail does nothing, so filter changes update visibility without loading
    ''' pictures.
    ''' </summary>
    Public Property NotAction As Boolean = False

    Public UI As UIHelper

    ''' <summary>
    ''' One tile: its border, button, image and caption, plus the picture's file and metadata. Both
    ''' thumbnails are cached here so changing ItemHeight can switch between them without reloading.
    ''' </summary>
    Public Class ImageListItem
        Public Property Owner As NImageList
        ''' <summary>
        ''' The setter repaints the tile from the owner's BgColor2/ForeColor2 or BgColor/ForeColor
        ''' resources and adds or removes the item in Owner.SelectedItems, without adding
        ''' duplicates. Owner, MainBorder and TB must be set before the first assignment.
        ''' </summary>
        Public Property Selected As Boolean
            'Selected変わったイベント時
            Set(value As Boolean)
                _Selected = value
                If value = True Then
                    Me.MainBorder.Background = Owner.FindResource("BgColor2")
                    Me.TB.Foreground = Owner.FindResource("ForeColor2")
                    If Owner.SelectedItems.IndexOf(Me) < 0 Then
                        Owner.SelectedItems.Add(Me)
                    End If
                Else
                    Me.MainBorder.Background = Owner.FindResource("BgColor")
                    Me.TB.Foreground = Owner.FindResource("ForeColor")
                    Owner.SelectedItems.Remove(Me)
                End If
            End Set
            Get
                Return _Selected
            End Get
        End Property
        Private _Selected As Boolean = False
        ''' <summary>
        ''' Index of this item in Owner.Items. It is assigned from Items.Count when added and
        ''' reassigned after items are removed.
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
        ''' <summary>
        ''' Add sets B to the same Border as MainBorder. Sorting places B into IL, and visibility is
        ''' set on MainBorder.
        ''' </summary>
        Public Property B As Border
        Public Property TB As TextBlock

        ''' <summary>
        ''' True only for items created by the Add overload that takes a file name and an optional
        ''' original name.
        ''' </summary>
        Public Property NewFlg As Boolean = False

    End Class

    ''' <summary>
    ''' Raised after a click has toggled an item's selection. The sender is the tile's Button, whose
    ''' Tag is the ImageListItem.
    ''' </summary>
    Public Event ImageClick As EventHandler

    ''' <summary>
    ''' Set when ChangeThumbnail starts a background load, so later calls return at once. Only Clear
    ''' resets it.
    ''' </summary>
    Private _BigThumFlg As Boolean = False

    ''' <summary>
    ''' The timer ticks once a second but only runs while ChangeThumbnail is waiting for its work
    ''' items.
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()
        AddHandler BigThumTim.Tick, AddressOf Me.TimerCheck
        BigThumTim.Interval = New TimeSpan(0, 0, 1)

        UI = New UIHelper(gr, BS)

    End Sub

    ''' <summary>
    ''' Position where the left button went down, in the same coordinate frame that
    ''' Image_PreviewMouseMove measures in, so their difference is the drag distance.
    ''' </summary>
    Private startpoint As Point

    ''' <summary>
    ''' Polling timer for TimerCheck. It is started by ChangeThumbnail and restarted by TimerCheck
    ''' until every work item has reported.
    ''' </summary>
    Private BigThumTim As New DispatcherTimer()

    Private ThreadItemCount As Integer
    Private ThreadItemEndCount As Integer

    ''' <summary>
    ''' カルテ№指定のソート
    ''' </summary>
    ''' <param name="Kijyunbi">次へ、最初へ等の場合</param>
    ''' <remarks></remarks>
    Public Sub SortByKarte(Kijyunbi As Date)
        ' Like the other sorts, this starts from an empty IL, no selection, no anchor, and an
        ' empty DisplayedItems before refilling them.
        Me.IL.Children.Clear()
        Me.SelectedAll(False)
        Me.DisplayedItems.Clear()
        Me.LastSelectedID = -1
        Me.Offset = 0
        ' Karte items dated on or before the given date, newest first.
        Dim s1 = From s In Me.Items Where s.ImageInfo.ImageType = ImageTypeEnum.Karte And s.ImageInfo.ImageDate <= Kijyunbi
                 Order By s.ImageInfo.ImageDate Descending

        ' Exit For keeps only the first match, so at most one Karte item, the most recent one,
        ' leads the list.
        For Each item In s1
            Me.IL.Children.Add(item.B)
            Me.DisplayedItems.Add(item)
            Exit For
        Next

        ' The other items dated exactly on the given date follow, grouped by ImageType order.
        Dim s2r = From s In Me.Items Where s.ImageInfo.ImageDate = Kijyunbi And Not s.ImageInfo.ImageType = ImageTypeEnum.Karte
                  Order By s.ImageInfo.ImageType

        For Each item In s2r
            Me.IL.Children.Add(item.B)
            Me.DisplayedItems.Add(item)
        Next


    End Sub

    ''' <summary>
    ''' Recomputes every item's visibility and then asks SetThumbnail to load pictures for items
    ''' that are now visible and still lack one.
    ''' </summary>
    Public Sub VisibleChange()
        For Each item As ImageListItem In Me.Items
            Me.VisibleChangeSolo(item)
        Next
        Me.SetThumbnail()

    End Sub
    ''' <summary>
    ''' Decides whether one tile is shown. The date rule is applied first and then the type flag,
    ''' and both must pass.
    ''' </summary>
    Private Sub VisibleChangeSolo(i As ImageListItem)
        Dim VisibleF As Boolean = True

        ' Collapsed first, so the tile stays hidden if any later check throws.
        i.MainBorder.Visibility = System.Windows.Visibility.Collapsed

        ' With DateAll off, only the exact Hyojibi date passes. With it on and PictureAllYear
        ' above zero, pictures older than that many years before today are hidden. For example, a
        ' value of 3 hides anything dated before the day three years ago. Zero or less shows all
        ' dates.
        If DateAll = False Then
            If i.ImageInfo.ImageDate <> _Hyojibi Then
                VisibleF = False
            End If
        Else
            If BS.PictureAllYear > 0 Then
                If i.ImageInfo.ImageDate < DateAdd(DateInterval.Year, BS.PictureAllYear * -1, Today) Then
                    VisibleF = False
                End If
            End If
        End If


        Select Case i.ImageInfo.ImageType
            Case ImageTypeEnum.Panorama
                If Me._PanoVisible = False Then
                    VisibleF = False
                End If
            Case ImageTypeEnum.CT
                If Me._CTVisible = False Then
                    VisibleF = False
                End If
            Case ImageTypeEnum.Dental
                If Me._DentalVisible = False Then
                    VisibleF = False
                End If
            Case ImageTypeEnum.IntraOral
                If Me._IntraOralVisible = False Then
                    VisibleF = False
                End If
            ' Karte items are governed by the PanoVisible flag rather than a flag of their own.
            Case ImageTypeEnum.Karte
                If Me._PanoVisible = False Then
                    VisibleF = False
                End If
            Case ImageTypeEnum.Video
                If Me._VideoVisible = False Then
                    VisibleF = False
                End If
            Case ImageTypeEnum.SetPicture
                If Me._SetPictureVisible = False Then
                    VisibleF = False
                End If
            Case ImageTypeEnum.Clinical
                If Me._ClinicalVisible = False Then
                    VisibleF = False
                End If
            ' Any type not matched above falls under EtcVisible.
            Case Else
                If Me._EtcVisible = False Then
                    VisibleF = False
                End If

        End Select

        If VisibleF = True Then
            i.MainBorder.Visibility = System.Windows.Visibility.Visible
        Else
            i.MainBorder.Visibility = System.Windows.Visibility.Collapsed
            ' A tile that becomes hidden is also deselected, so actions on SelectedItems never
            ' include pictures the user cannot see.
            If i.Selected = True Then
                i.Selected = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' False clears every displayed item's selection. True (the default, used by Ctrl+A) first
    ''' clears and then selects every item in DisplayedItems, whether or not its tile is currently
    ''' visible. Items not in DisplayedItems are not touched.
    ''' </summary>
    Public Sub SelectedAll(Optional Bool As Boolean = True)

        If Bool = False Then
            For Each i As ImageListItem In Me.DisplayedItems
                If i.Selected = True Then
                    i.Selected = False
                End If
            Next
            Me.SelectedItems.Clear()
        Else
            ' Deselecting first, and clearing the list, keeps SelectedItems in display order once
            ' everything is selected again.
            For Each i As ImageListItem In Me.DisplayedItems
                If i.Selected Then
                    i.Selected = False
                End If
            Next

            Me.SelectedItems.Clear()


            For Each i As ImageListItem In Me.DisplayedItems
                If Not i.Selected Then
                    i.Selected = True
                End If
            Next

        End If


    End Sub

    ''' <summary>
    ''' Newest date first. Items with the same date are ordered by file name, also descending.
    ''' </summary>
    Public Sub SortByDate()
        Me.IL.Children.Clear()
        Me.SelectedAll(False)
        Me.DisplayedItems.Clear()
        Me.LastSelectedID = -1
        Me.Offset = 0

        ' Every item is placed into IL, hidden ones included; their tiles stay collapsed by
        ' visibility rather than being left out.
        Dim students =
            From s In Me.Items
            Order By s.ImageInfo.ImageDate Descending, System.IO.Path.GetFileName(s.FileName) Descending

        For Each item In students
            Me.IL.Children.Add(item.B)
            Me.DisplayedItems.Add(item)
        Next
    End Sub

    ''' <summary>
    ''' Re-applies the stored SortOrder without changing it. Call it after adding items with the
    ''' first Add overload so they reach IL and DisplayedItems.
    ''' </summary>
    Public Sub Sort()
        If _SortOrder = SortOrderEnum.Date Then
            Me.SortByDate()
        Else
            Me.SortByKind()
        End If
    End Sub
    ''' <summary>
    ''' Groups items by ImageType order and then by file name ascending. This rebuilds IL and clears
    ''' selection the same way as SortByDate.
    ''' </summary>
    Public Sub SortByKind()
        Me.IL.Children.Clear()
        Me.SelectedAll(False)
        Me.DisplayedItems.Clear()
        Me.LastSelectedID = -1
        Me.Offset = 0

        Dim students =
            From s In Me.Items
            Order By s.ImageInfo.ImageType, System.IO.Path.GetFileName(s.FileName)

        For Each item In students
            Me.IL.Children.Add(item.B)
            Me.DisplayedItems.Add(item)
        Next

    End Sub

    ''' <summary>
    ''' Builds a tile for a picture with known metadata and appends it to Items, but does not place
    ''' it into IL or DisplayedItems; a later sort does that. The picture itself is not loaded here;
    ''' SetThumbnail or the thumbnail loaders fill it in once the tile is visible.
    ''' </summary>
    Public Sub Add(FileName As String, II As ImageInfomation)
        ' Pictures whose metadata is marked not visible, such as ones deleted by MnuDelete_Click,
        ' are skipped entirely.
        If II.Visible = False Then
            Exit Sub
        End If
        Dim listItem As New ImageListItem()

        ' The new ID equals the item's future index in Items, because it is added at the end.
        Dim itemnum As Integer = Me.Items.Count
        Dim G As New Grid()
        Dim CDf As ColumnDefinition
        Dim RDf As RowDefinition
        Dim RDf2 As RowDefinition


        RDf = New RowDefinition()
        RDf2 = New RowDefinition()
        CDf = New ColumnDefinition()

        Dim B As New Border
        Dim btn As New Button
        Dim Img As New Image
        Dim T As New TextBlock


        btn.FocusVisualStyle = Nothing

        Dim cm As New ContextMenu


        Dim mnu As New MenuItem
        mnu.Header = "削除"
        cm.Items.Add(mnu)
        AddHandler mnu.Click, AddressOf Me.MnuDelete_Click

        Dim mnu2 As New MenuItem
        mnu2.Header = "エクスポート"
        cm.Items.Add(mnu2)
        AddHandler mnu2.Click, AddressOf Me.MnuExport_Click

        ' Clinical pictures get no patient-move entry, and MnuKanjyaMove_Click also skips them if
        ' they are selected.
        If II.ImageType <> ImageTypeEnum.Clinical Then
            Dim mnu3 As New MenuItem
            mnu3.Header = "患者間移動"
            cm.Items.Add(mnu3)
            AddHandler mnu3.Click, AddressOf Me.MnuKanjyaMove_Click
        End If


        ' Printing is offered only for pictures made by the three helper programs MnuPrint_Click
        ' can launch, or for set pictures that have a print layout file.
        If II.ExeID = ExeIDEnum.Plaque Or II.ExeID = ExeIDEnum.Pocket Or II.ExeID = ExeIDEnum.KokuJyoho Or (II.ImageType = ImageTypeEnum.SetPicture And II.PrintXMLFile <> "") Then
            Dim mnu4 As New MenuItem
            mnu4.Header = "印刷"
            cm.Items.Add(mnu4)
            AddHandler mnu4.Click, AddressOf Me.MnuPrint_Click
        End If

        Dim mnu5 As New MenuItem
        mnu5.Header = "プロパティ"
        cm.Items.Add(mnu5)
        AddHandler mnu5.Click, AddressOf Me.MnuProperty_Click
        btn.ContextMenu = cm
        ' The menu handlers act on SelectedItems, not on this tag. A right-click selects the item
        ' first in Image_MouseDown so that it is included.
        mnu.Tag = listItem


        ' Click toggles selection, touch is handled separately so the click it produces can be
        ' ignored, a double click opens the editor, and a right mouse-down selects the item for
        ' the context menu.
        AddHandler btn.Click, AddressOf Me.Image_Click
        AddHandler btn.TouchDown, AddressOf Me.Image_Touch
        AddHandler btn.MouseDoubleClick, AddressOf Me.Image_DoubleClick
        AddHandler btn.MouseDown, AddressOf Me.Image_MouseDown
        AddHandler btn.StylusSystemGesture, AddressOf Me.Image_StylusSystemGesture

        AddHandler btn.PreviewMouseDown, AddressOf Me.Image_PreviewMouseDown
        AddHandler btn.PreviewMouseMove, AddressOf Me.Image_PreviewMouseMove
        listItem.MainBorder = B
        listItem.Button = btn
        listItem.ID = itemnum
        listItem.Owner = Me
        listItem.B = B
        listItem.ImageInfo = II
        listItem.Image = Img
        listItem.SmallThumbnailImage = Nothing
        listItem.BigThumbnailImage = Nothing
        listItem.TB = T

        ' Border names and tags carry the item number. Together with ID they identify the tile.
        B.Name = "I" & itemnum
        B.Tag = itemnum

        If Me.ShadowMode = True Then
            B.Effect = Me.FindResource("BorderEffect")
        End If


        B.CornerRadius = New CornerRadius(2.0)
        B.BorderBrush = Me.FindResource("BorderColor")
        B.BorderThickness = New Thickness(1.0)

        ' No picture is loaded yet, so the width assumes a 4:3 picture until a thumbnail replaces
        ' it. Example: ItemHeight 120 gives 120/3*4+16 = 176.
        B.Width = (Me._ItemHeight / 3 * 4) + 16
        B.Height = Me._ItemHeight + 40
        B.Margin = New Thickness(0, 0, 8, 20)
        B.Background = Brushes.White
        B.Child = G
        ' Two grid rows: the picture button fills the first row, and the caption takes a fixed
        ' 25-unit second row.
        RDf2.Height = New GridLength(25)


        G.ShowGridLines = False
        G.ColumnDefinitions.Add(CDf)
        G.RowDefinitions.Add(RDf)
        G.RowDefinitions.Add(RDf2)

        btn.Style = Me.FindResource("ButtonStyle")
        Img.Source = listItem.SmallThumbnailImage
        btn.Content = Img
        btn.Tag = listItem
        Grid.SetColumn(btn, 0)
        Grid.SetRow(btn, 0)

        T.Style = Me.FindResource("TBStyle")

        'タイトルは作成日とする
        T.Text = listItem.ImageInfo.ImageDate.ToString("yy/M/d")
        Grid.SetColumn(T, 0)
        Grid.SetRow(T, 1)

        G.Children.Add(btn)
        G.Children.Add(T)

        listItem.FileName = FileName

        ' Visibility is decided before the item joins Items, so a filtered-out picture starts
        ' collapsed.
        Me.VisibleChangeSolo(listItem)

        'イメージ一覧に画像を追加。
        Me.Items.Add(listItem)

    End Sub

    ''' <summary>
    ''' Adds a tile for a file that has no metadata yet. The thumbnail is loaded immediately and the
    ''' tile goes straight into IL, but not into DisplayedItems, so range selection and Ctrl+A do
    ''' not reach it until the list is sorted. These tiles have no context menu and no double-click
    ''' handling.
    ''' </summary>
    Public Sub Add(FileName As String, Optional Original As String = "")
        Dim listItem As New ImageListItem()
        Dim itemnum As Integer = Me.Items.Count
        Dim G As New Grid()
        Dim CDf As ColumnDefinition
        Dim RDf As RowDefinition
        Dim RDf2 As RowDefinition


        RDf = New RowDefinition()
        RDf2 = New RowDefinition()
        CDf = New ColumnDefinition()

        Dim B As New Border
        Dim btn As New Button
        Dim Img As New Image
        Dim T As New TextBlock
        Dim bi As BitmapImage
        ' Fixed tile picture height for this overload; ItemHeight is not used.
        Dim h As Integer = 120

        Dim II As New ImageInfomation

        AddHandler btn.Click, AddressOf Me.Image_Click
        AddHandler btn.TouchDown, AddressOf Me.Image_Touch
        AddHandler btn.PreviewMouseDown, AddressOf Me.Image_MouseDown
        AddHandler btn.PreviewMouseMove, AddressOf Me.Image_PreviewMouseMove


        ' An embedded EXIF thumbnail is tried first. Otherwise the file itself is decoded at the
        ' height h.
        bi = Functions.ReadThumbnailFromExifByImage(FileName)
        If bi Is Nothing Then
            bi = New BitmapImage
            Functions.ReadThumBitmapImageFromStream(bi, FileName, h)
        End If


        listItem.MainBorder = B
        listItem.Button = btn
        listItem.ID = itemnum
        listItem.Owner = Me
        listItem.B = B
        listItem.Image = Img
        listItem.SmallThumbnailImage = bi
        listItem.TB = T
        listItem.ImageInfo = II
        ' A new ImageInfomation holding only the original file name marks the item as newly added
        ' rather than loaded from stored metadata.
        listItem.NewFlg = True
        II.SourceFile = Original

        B.Name = "I" & itemnum
        B.Tag = itemnum


        If Me.ShadowMode = True Then
            B.Effect = Me.FindResource("BorderEffect")
        End If

        B.CornerRadius = New CornerRadius(2.0)
        B.BorderBrush = Me.FindResource("BorderColor")
        B.BorderThickness = New Thickness(1.0)

        ' Uses the bitmap's device-independent size. Example: a 160x120 thumbnail gives
        ' 120/120*160+16 = 176.
        B.Width = (h / bi.Height * bi.Width) + 16
        B.Height = h + 40
        B.Margin = New Thickness(0, 0, 8, 20)
        B.Background = Brushes.White
        B.Child = G
        RDf2.Height = New GridLength(25)


        G.ShowGridLines = False
        G.ColumnDefinitions.Add(CDf)
        G.RowDefinitions.Add(RDf)
        G.RowDefinitions.Add(RDf2)

        btn.Style = Me.FindResource("ButtonStyle")
        Img.Source = listItem.SmallThumbnailImage
        btn.Content = Img
        btn.Tag = listItem
        Grid.SetColumn(btn, 0)
        Grid.SetRow(btn, 0)

        T.Style = Me.FindResource("TBStyle")
        ' The caption shows the original file name when one was given, otherwise the name of the
        ' file actually loaded.
        If Original = "" Then
            T.Text = System.IO.Path.GetFileName(FileName)
        Else
            T.Text = System.IO.Path.GetFileName(Original)
        End If
        Grid.SetColumn(T, 0)
        Grid.SetRow(T, 1)

        G.Children.Add(btn)
        G.Children.Add(T)


        listItem.FileName = FileName

        'イメージ一覧に画像を追加。
        Me.Items.Add(listItem)
        Me.IL.Children.Add(listItem.B)

    End Sub

    ''' <summary>
    ''' Empties every list and IL and resets the anchor, the scroll offset field and the flag that
    ''' allows ChangeThumbnail to run again.
    ''' </summary>
    Public Sub Clear()
        Me.IL.Children.Clear()
        Me.Items.Clear()
        Me.SelectedItems.Clear()
        Me.DisplayedItems.Clear()
        Me.LastSelectedID = -1
        _BigThumFlg = False
        Me.Offset = 0
    End Sub
    ''' <summary>
    ''' Starts a one-time background load of the large thumbnails for every item, hidden ones
    ''' included. It returns at once if a load has already started since the last Clear, or if more
    ''' items are displayed than the registry limit PICTURE_THUM_MAX_COUNT.
    ''' </summary>
    Public Sub ChangeThumbnail()
        If _BigThumFlg = True Then
            Return
        End If
        If DisplayedItems.Count > gr.regkey.GetValue("PICTURE_THUM_MAX_COUNT") Then
            Return
        End If

        ' The flag is set before queueing, so a second call made while work is in flight returns
        ' at once.
        _BigThumFlg = True
        ' TimerCheck compares this total with ThreadItemEndCount, which the work items raise one
        ' by one from zero for each load.
        Me.ThreadItemCount = Me.Items.Count
        Me.ThreadItemEndCount = 0
        ' One work item per entry in Items. Each one reports by raising ThreadItemEndCount,
        ' including items that already have a large thumbnail.
        For Each item In Me.Items
            ThreadPool.QueueUserWorkItem(AddressOf ThreadPoolWorkItem, item)
        Next
        ' TimerCheck polls once a second until all work items have reported, then swaps the large
        ' thumbnails in.
        BigThumTim.Start()
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread. The large thumbnail file is made here, off the UI thread, and
    ''' only the BitmapImage is created back on the dispatcher.
    ''' </summary>
    Private Sub ThreadPoolWorkItem(item As ImageListItem)

        'ここでサムネを生成する

        If item.BigThumbnailImage Is Nothing Then

            ' The thumbnail file is made only if it does not exist yet, so later loads reuse it
            ' from disk.
            If NFil.FileExt(MakeThumbnail.GetThumFileName500(item.FileName)) = False Then
                MakeThumbnail.GetThumImage500(item.FileName, MakeThumbnail.GetThumFileName500(item.FileName))
            End If

            ' The BitmapImage is created and stored on the UI thread at ApplicationIdle priority.
            ' The swaps that TimerCheck later queues at the same priority therefore run after
            ' these loads.
            Application.Current.Dispatcher.BeginInvoke(Sub()
                                                           Dim bi As BitmapImage
                                                           bi = New BitmapImage
                                                           Functions.ReadBitmapImageFromStream(bi, MakeThumbnail.GetThumFileName500(item.FileName))
                                                           item.BigThumbnailImage = bi
                                                       End Sub, DispatcherPriority.ApplicationIdle)
        End If
        ' Counted after the dispatcher load has been queued, not after it has run. TimerCheck
        ' relies on the same-priority ordering noted above for the picture to be present.
        Interlocked.Increment(Me.ThreadItemEndCount)
    End Sub
    ''' <summary>
    ''' Fills in pictures for visible tiles that have none. Parallel.ForEach only queues one
    ''' dispatcher callback per item; all the loading in SetThumnailImageInvoke runs on the UI
    ''' thread.
    ''' </summary>
    Public Sub SetThumbnail()

        If Me.Items.Count = 0 Then
            Return
        End If
        If Me.NotAction = True Then
            Return
        End If

        ' Called from VisibleChange, so every filter change triggers this unless NotAction is set.
        Parallel.ForEach(Me.Items, AddressOf SetThumnailImageInvoke)

    End Sub

    ''' <summary>
    ''' Doubles the width of Scl's vertical scroll bar and the height of its horizontal one. Each
    ''' call doubles them again, so it is meant to be called once. Scl's template must already be
    ''' applied, or FindName returns Nothing and nothing changes.
    ''' </summary>
    Public Sub TouchModeChange()
        Dim vbar As System.Windows.Controls.Primitives.ScrollBar = Me.Scl.Template.FindName("PART_VerticalScrollBar", Me.Scl)
        Dim hbar As System.Windows.Controls.Primitives.ScrollBar
        If Not vbar Is Nothing Then
            vbar.Width *= 2
        End If


        hbar = Me.Scl.Template.FindName("PART_HorizontalScrollBar", Me.Scl)
        If Not hbar Is Nothing Then
            hbar.Height *= 2
        End If

    End Sub
    ''' <summary>
    ''' A right-button press selects the item (without deselecting others) and makes it the anchor,
    ''' so the context menu that follows acts on it.
    ''' </summary>
    Private Sub Image_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Dim b As Button
        Dim item As ImageListItem
        b = sender
        item = b.Tag
        If e.RightButton = MouseButtonState.Pressed Then
            item.Selected = True
            Me.LastSelectedID = item.ID
        End If


    End Sub
    ''' <summary>
    ''' Selects the item, keeping any other selection, and opens it in the main window's editor.
    ''' Ignored in PrintMode. A two-finger tap also arrives here with no event args.
    ''' </summary>
    Private Sub Image_DoubleClick(sender As Object, e As RoutedEventArgs)
        If Me.PrintMode = True Then
            Exit Sub
        End If

        Dim b As Button
        Dim item As ImageListItem
        b = sender
        item = b.Tag
        If item.Selected = False Then
            item.Selected = True
        End If

        Me.MWindow.OpenEdit(item)
    End Sub
    ''' <summary>
    ''' Toggles the clicked item's selection, or extends a range with Shift when MouseShiftMode is
    ''' on, and then raises ImageClick.
    ''' </summary>
    Private Sub Image_Click(sender As Object, e As RoutedEventArgs)
        ' A touch has already toggled the item in Image_Touch. The click that the touch produces
        ' is swallowed here once so the toggle is not undone.
        If Me.TouchMode = True Then
            Me.TouchMode = False
            Exit Sub
        End If
        If Me.PrintMode = True Then
            Exit Sub
        End If

        Dim b As Button
        Dim item As ImageListItem
        b = sender
        item = b.Tag
        Dim maxID, minID As Integer

        ' Shift without an anchor behaves like a plain toggle. Shift with an anchor selects the
        ' range between the anchor and the clicked item. No Shift toggles.
        If Me.MouseShiftMode = True Then
            If (Keyboard.Modifiers And ModifierKeys.Shift) Then
                'Shiftキー(S)押されたら
                If Me.LastSelectedID = -1 Then

                    ' Deselecting does not clear LastSelectedID; only a selection moves the
                    ' anchor.
                    If item.Selected = True Then
                        item.Selected = False
                    Else
                        item.Selected = True
                        Me.LastSelectedID = item.ID
                    End If

                Else
                    ' Both ends are positions in DisplayedItems. Example: anchor at display
                    ' position 7 and a click on position 3 select positions 3 through 7.
                    Dim anchor As Integer = Me.DisplayedItems.IndexOf(Items(Me.LastSelectedID))
                    Dim clicked As Integer = Me.DisplayedItems.IndexOf(item)
                    If anchor > clicked Then
                        maxID = anchor
                        minID = clicked
                    Else
                        minID = anchor
                        maxID = clicked
                    End If

                    ' The anchor is found by its ID as an index into Items, so it relies on each
                    ' item's ID matching its position in Items. Shown items between the anchor and
                    ' the click, in display order, are added to the selection. Nothing is
                    ' deselected, and the anchor does not move.
                    For s = minID To maxID
                        If Me.DisplayedItems(s).MainBorder.Visibility = System.Windows.Visibility.Visible Then
                            Me.DisplayedItems(s).Selected = True
                        End If
                    Next
                End If
            Else

                If item.Selected = True Then
                    item.Selected = False
                Else
                    item.Selected = True
                    Me.LastSelectedID = item.ID
                End If
            End If
        Else
            '通常
            If item.Selected = True Then
                item.Selected = False
            Else
                item.Selected = True
                Me.LastSelectedID = item.ID
            End If
        End If




        ' Raised after every click that is not swallowed, in every selection mode.
        RaiseEvent ImageClick(sender, e)

    End Sub
    ''' <summary>
    ''' Starts a drag once the left button has moved past the system drag threshold from the point
    ''' recorded in Image_PreviewMouseDown. It does nothing unless DragMode is on.
    ''' </summary>
    Private Sub Image_PreviewMouseMove(sender As Object, e As MouseEventArgs)
        If Me.DragMode = False Then
            Return
        End If


        ' Passing Nothing measures relative to the root element, the same frame used for
        ' startpoint.
        Dim mousePos = e.GetPosition(Nothing)
        Dim diff = Me.startpoint - mousePos


        Dim myButton As Button = sender
        Dim myButtonItem As ImageListItem


        ' Either the horizontal or the vertical movement must exceed the system drag distance
        ' before a drag starts.
        If e.LeftButton = MouseButtonState.Pressed _
        AndAlso (Math.Abs(diff.X) > SystemParameters.MinimumHorizontalDragDistance _
        OrElse Math.Abs(diff.Y) > SystemParameters.MinimumVerticalDragDistance) Then

            myButtonItem = myButton.Tag
            If myButtonItem.Selected = False Then
                myButtonItem.Selected = True
            End If

            ' The data is the Button under the format "ImageItem". A drop target reads the
            ' ImageListItem from its Tag and can read the owner's SelectedItems, because the
            ' dragged item is selected first.
            Dim dataObject = New DataObject("ImageItem", myButton)
            ' DoDragDrop blocks until the drop completes or is cancelled, and only a copy effect
            ' is offered.
            DragDrop.DoDragDrop(myButton, dataObject, DragDropEffects.Copy)

        End If

    End Sub

    ''' <summary>
    ''' Opens property windows for the selection. With one item, one window opens. With several, the
    ''' user picks batch mode, which opens a single window for the whole SelectedItems list, or one
    ''' window per item.
    ''' </summary>
    Friend Sub MnuProperty_Click(sender As Object, e As RoutedEventArgs)

        If Me.SelectedItems.Count > 0 Then

            '2個選択されている場合 
            If Me.SelectedItems.Count > 1 Then

                ' The rules listed to the user next describe how the batch property window
                ' overwrites values; this control only passes it the list.
                If MessageBox.Show("複数選択されています" + vbCrLf + "一括選択モードで起動しますか", "", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then

                    Dim s As New Text.StringBuilder
                    s.Append("一括選択モードは以下のルールで情報を更新します。" + vbCrLf + vbCrLf)
                    s.Append("　● 付箋は１回以上クリックした場合は、全ての写真が設定どおりに上書きされます。" + vbCrLf)
                    s.Append("　　（間違えてクリックした場合は、必ずキャンセルで閉じてからやり直してください）" + vbCrLf)
                    s.Append("　● 撮影日／作成日は、入力した場合のみ、全ての写真が日付が上書きされます。" + vbCrLf)
                    s.Append("　● 起動プログラム／写真種類は、設定すると全ての写真のデータが上書きされます。" + vbCrLf)
                    s.Append("　● 写真ID,オリジナル,TW3Dソースフォルダ,歯番は変更できません" + vbCrLf)
                    s.Append("　● 一括症例登録は出来ません" + vbCrLf)

                    MessageBox.Show(s.ToString)
                    ' In batch mode, no file, XML path or single ImageInfomation is passed; the
                    ' window gets the selected list instead.
                    Dim win As New WinProperty("", "", gr, Me.MWindow.FusenM, Nothing, Me.SelectedItems)
                    win.Owner = Me.MWindow
                    win.UI = Me.MWindow.UI
                    win.KI = Me.MWindow.KI
                    win.Show()
                    Exit Sub
                Else
                    ' Opening more than five separate windows needs an extra confirmation.
                    If Me.SelectedItems.Count > 5 Then
                        If MessageBox.Show("大量のプロパティ画面が開きます。続行しますか", "", MessageBoxButton.YesNo) = MessageBoxResult.No Then
                            Exit Sub
                        End If
                    End If

                    For Each it As ImageListItem In Me.SelectedItems
                        Dim win As New WinProperty(it.ImageInfo.XmlFile, it.FileName, gr, Me.MWindow.FusenM, it.ImageInfo, Nothing)
                        ' Manual placement for each of several windows. The single-item and batch
                        ' windows use their default placement.
                        win.WindowStartupLocation = WindowStartupLocation.Manual
                        win.Owner = Me.MWindow
                        win.UI = Me.MWindow.UI
                        win.KI = Me.MWindow.KI
                        win.Show()
                    Next
                End If
            Else
                Dim item As ImageListItem

                item = Me.SelectedItems(0)
                Dim win As New WinProperty(item.ImageInfo.XmlFile, item.FileName, gr, Me.MWindow.FusenM, item.ImageInfo, Nothing)
                win.Owner = Me.MWindow
                win.UI = Me.MWindow.UI
                win.KI = Me.MWindow.KI
                win.Show()
            End If

        End If


    End Sub

    ''' <summary>
    ''' Copies each selected picture into a folder the user picks, with a progress window, then
    ''' clears the selection. The selection is cleared even when the dialog is cancelled.
    ''' </summary>
    Friend Sub MnuExport_Click(sender As Object, e As RoutedEventArgs)
        If Me.SelectedItems.Count > 0 Then
            Using fbd As New Forms.FolderBrowserDialog
                fbd.SelectedPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Desktop)
                fbd.ShowNewFolderButton = True
                If fbd.ShowDialog = Forms.DialogResult.OK Then
                    Dim Folder As String
                    Dim FName As String
                    Dim mw As New WinMater
                    mw.PB.Maximum = Me.SelectedItems.Count
                    mw.PB.Minimum = 0
                    mw.PB.Value = 0
                    mw.Owner = Me.MWindow
                    mw.Show()
                    For Each item In Me.SelectedItems

                        Folder = fbd.SelectedPath
                        ' The name is the picture date as yyyy-MM-dd, a space, the patient number,
                        ' the patient name made safe for file names, and the original base name in
                        ' parentheses, followed by the original extension. Example: a file
                        ' IMG01.jpg becomes "<date> <number><name>(IMG01).jpg".
                        FName = NFil.GetFullPath(Folder, item.ImageInfo.ImageDate.ToString("yyyy-MM-dd") + " " + gr.GetPatientNo(MWindow.KI.KaruteNo) + NStr.ReplaceFileName(MWindow.KI.KanjyaMei) + "(" + System.IO.Path.GetFileNameWithoutExtension(item.FileName) + ")" + System.IO.Path.GetExtension(item.FileName))
                        NFil.FileCopy(item.FileName, FName, False)
                        mw.PB.Value += 1
                        ' Lets the progress bar repaint while the copy loop holds the UI thread.
                        mw.DoEvents()
                    Next

                    mw.Close()
                End If
            End Using

            Me.SelectedAll(False)
        Else
            MessageBox.Show("エクスポートするデータを選択して下さい", "")
        End If

    End Sub


    ''' <summary>
    ''' Needs exactly one selected picture. Plaque, Pocket and KokuJyoho pictures launch their
    ''' helper program from the application folder. A set picture is printed by the main window. Any
    ''' other type does nothing.
    ''' </summary>
    Friend Sub MnuPrint_Click(sender As Object, e As RoutedEventArgs)
        If Me.SelectedItems.Count = 1 Then
            Dim item As ImageListItem

            item = Me.SelectedItems(0)

            'プラークチャレンジなら
            If item.ImageInfo.ExeID = ExeIDEnum.Plaque Then

                Dim NengappiStr2 As String = item.ImageInfo.ImageDate.ToString("yyyy/MM/dd")

                Dim fn As String = NFil.GetFullPath(gr.GetApplicationFolder(), "Plaque.exe")

                ' The arguments are /c with the patient number, /d with the picture date as
                ' yyyy/MM/dd, and /b.
                System.Diagnostics.Process.Start(fn, "/c " + gr.GetPatientNo(KaruteNo) + " /d " + NengappiStr2 + " /b")

                'なおナヴィ君なら
            ElseIf item.ImageInfo.ExeID = ExeIDEnum.Pocket Then

                Dim NengappiStr2 As String = item.ImageInfo.ImageDate.ToString("yyyy/MM/dd")

                Dim fn As String = NFil.GetFullPath(gr.GetApplicationFolder(), "Pocket.exe")

                System.Diagnostics.Process.Start(fn, "/c " + gr.GetPatientNo(KaruteNo) + " /d " + NengappiStr2 + " /b")

            ElseIf item.ImageInfo.ExeID = ExeIDEnum.KokuJyoho Then

                Dim NengappiStr2 As String = item.ImageInfo.ImageDate.ToString("yyyy/MM/dd")

                Dim fn As String = NFil.GetFullPath(gr.GetApplicationFolder(), "KokuJyoho.exe")

                System.Diagnostics.Process.Start(fn, "/c " + gr.GetPatientNo(KaruteNo) + " /d " + NengappiStr2 + " /b")

            ElseIf item.ImageInfo.ImageType = ImageTypeEnum.SetPicture Then

                ' Reached only when ExeID matched none of the helper programs above.
                MWindow.DirectPrint(item)
            End If

        Else
            MessageBox.Show("印刷するデータを１つ選択して下さい。")
        End If

    End Sub

    ''' <summary>
    ''' Moves the selected non-clinical pictures to another patient chosen through a patient search.
    ''' Each picture is hidden and taken out of Items before its files are copied into the target
    ''' patient's folder and the originals are removed.
    ''' </summary>
    Private Sub MnuKanjyaMove_Click(sender As Object, e As RoutedEventArgs)
        If Me.SelectedItems.Count > 0 Then


            Dim Msg As String
            Msg = "移動先の患者を選択してください"
            MessageBox.Show(Msg)

            ' A separate UIHelper is created for the search so that its chosen patient in KI is
            ' read only for this move.
            Dim fm As New UIHelper(gr, BS)

            fm.Owner = Me.MWindow
            If fm.PatientSearch = True Then
                Dim KI As KanjyaItem
                KI = fm.KI

                If MessageBox.Show(KI.KanjyaMei + "に移動してもよろしいですか？", "確認", MessageBoxButton.OKCancel) = MessageBoxResult.Cancel Then
                    Exit Sub
                End If

                ' Each item is hidden, removed from Items and given the target patient number
                ' before any file is copied. A failed copy therefore still leaves it out of the
                ' list until the list is reloaded.
                For Each i As ImageListItem In Me.SelectedItems
                    If i.ImageInfo.ImageType = ImageTypeEnum.Clinical Then
                        Continue For
                    End If

                    i.B.Visibility = System.Windows.Visibility.Collapsed
                    Me.Items.Remove(i)
                    i.ImageInfo.KNo = KI.KaruteNo

                    Dim dn As String


                    ' The file name is worked out relative to the current patient's folder and
                    ' then placed under the target patient's folder, so any subfolder part is
                    ' kept.
                    dn = Functions.GetDynamicFileName(i.FileName, gr.GetPatientFolder(Me.KaruteNo))

                    Dim fn As String
                    fn = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), dn)

                    ' The metadata and the originals are written or deleted only after the picture
                    ' copy succeeds. Otherwise the item is left as it is on disk.
                    If NFil.FileCopy(i.FileName, fn, True) Then

                        If i.ImageInfo.SourceFile <> "" Then

                            Dim SourceFn, CopySourceFn As String

                            ' The source file is expected beside the picture, and it is copied to
                            ' the same name beside the new copy. If that copy fails, the rest of
                            ' the work for this item is skipped and the originals stay.
                            SourceFn = NFil.GetFullPath(System.IO.Path.GetDirectoryName(i.FileName), i.ImageInfo.SourceFile)
                            CopySourceFn = NFil.GetFullPath(System.IO.Path.GetDirectoryName(fn), i.ImageInfo.SourceFile)

                            If Not SourceFn = "" And Not CopySourceFn = "" Then

                                If NFil.FileCopy(SourceFn, CopySourceFn, False) = False Then
                                    MessageBox.Show("ソースファイル（" + i.ImageInfo.SourceFile + ")のコピーに失敗しました")
                                    Continue For
                                End If

                            Else

                                NFil.FileDelete(SourceFn)
                            End If

                        End If


                        ' The metadata is saved beside the new picture under the picture's base
                        ' name with .xml, carrying the changed patient number.
                        Dim xfn As String
                        xfn = NFil.GetFullPath(System.IO.Path.GetDirectoryName(fn), System.IO.Path.GetFileNameWithoutExtension(i.FileName) + ".xml")
                        GlobalRegistry.NXmlClass.SaveXmlClass(xfn, i.ImageInfo, GetType(ImageInfomation), False)
                        ' After the copy, the original picture, its XML and both thumbnail files
                        ' in the Thumbnail and Thumbnail500 subfolders are deleted.
                        NFil.FileDelete(i.FileName)
                        NFil.FileDelete(i.ImageInfo.XmlFile)
                        NFil.FileDelete(NFil.GetFullPath(System.IO.Path.GetDirectoryName(i.FileName), "Thumbnail\" + System.IO.Path.GetFileName(i.FileName)))

                        NFil.FileDelete(NFil.GetFullPath(System.IO.Path.GetDirectoryName(i.FileName), "Thumbnail500\" + System.IO.Path.GetFileName(i.FileName)))

                    End If

                Next
                ' IDs are renumbered to match positions in Items again, and the anchor is dropped
                ' because its ID may now point to another item.
                For n As Integer = 0 To Me.Items.Count - 1
                    Me.Items(n).ID = n
                Next
                Me.LastSelectedID = -1
            End If

            ' This message and the deselect below also run when the patient search is cancelled.
            MessageBox.Show("移動処理が完了しました")

            Me.SelectedAll(False)
        Else
            MessageBox.Show("患者間データ移動するデータを選択して下さい", "")
        End If


    End Sub

    ''' <summary>
    ''' After confirmation, each selected picture is marked not visible in its XML, logged to
    ''' DeleteList.txt, copied with its XML into the patient's TrashBox folder, and then its files
    ''' are deleted. Errors for one picture are ignored and the loop moves on to the next.
    ''' </summary>
    Friend Sub MnuDelete_Click(sender As Object, e As RoutedEventArgs)


        If Me.SelectedItems.Count > 0 Then
            If MessageBox.Show("削除してもよろしいですか", "", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.No Then
                Exit Sub
            End If

            For Each item As ImageListItem In Me.SelectedItems

                ' The tile is hidden and dropped from Items, but it stays in DisplayedItems until
                ' the next sort.
                item.B.Visibility = System.Windows.Visibility.Collapsed
                Me.Items.Remove(item)
                ' The Visible=False flag is saved before any file is touched, so a later load
                ' through the first Add overload skips the picture even if the trash copy fails.
                item.ImageInfo.Visible = False
                GlobalRegistry.NXmlClass.SaveXmlClass(item.ImageInfo.XmlFile, item.ImageInfo, GetType(ImageInfomation), False)

                '2014-03-10 TrashBox対応.
                Try
                    Dim TrashFolder As String
                    ' Trash copies go to a TrashBox folder under the patient folder. A failure to
                    ' create the folder is ignored and surfaces later as a failed copy.
                    TrashFolder = NFil.GetFullPath(gr.GetPatientFolder(KaruteNo), "TrashBox")

                    If Not NFol.FolderExt(TrashFolder) Then
                        Try
                            System.IO.Directory.CreateDirectory(TrashFolder)
                        Catch ex As Exception

                        End Try
                    End If
                    Dim CN As String = ""
                    'バックアップの作成
                    Dim FI As New FileInfo(item.FileName)
                    ' For a picture stored in a subfolder of the patient folder, the trash path
                    ' gets a subfolder with the same name, so files from different subfolders do
                    ' not collide.
                    If gr.GetPatientFolder(KaruteNo) <> FI.Directory.FullName Then
                        CN = FI.Directory.Name
                        TrashFolder = NFil.GetFullPath(TrashFolder, CN)

                        If Not NFol.FolderExt(TrashFolder) Then
                            Try
                                System.IO.Directory.CreateDirectory(TrashFolder)
                            Catch ex As Exception

                            End Try
                        End If
                    End If
                    Dim FS, FX As String
                    FS = NFil.GetFullPath(TrashFolder, FI.Name)

                    Dim FiX As New FileInfo(item.ImageInfo.XmlFile)
                    FX = NFil.GetFullPath(TrashFolder, FiX.Name)

                    'ログ書き込み
                    Using sw As New StreamWriter(System.IO.Path.Combine(gr.BaseFolder, "DeleteList.txt"), True)
                        ' Each log line holds the patient number, the current time, the picture
                        ' path, the XML path, and the two trash destinations, separated by commas.
                        Dim s As New StringBuilder
                        s.Append(KaruteNo)
                        s.Append(",")
                        s.Append(Now.ToString("yyyy/MM/dd HH:mm:ss"))
                        s.Append(",")
                        s.Append(item.FileName)
                        s.Append(",")
                        s.Append(FiX)
                        s.Append(",")
                        s.Append(FS)
                        s.Append(",")
                        s.Append(FX)

                        sw.WriteLine(s.ToString())
                        sw.Flush()
                        sw.Close()
                    End Using


                    ' The image and its XML are both copied into the trash folder before either is
                    ' deleted; if either copy fails, neither is deleted.
                    If Not NFil.FileCopy(item.FileName, FS, False) OrElse Not NFil.FileCopy(item.ImageInfo.XmlFile, FX, False) Then Exit Try
                    ' Only the small thumbnail is removed here; the Thumbnail500 file is left in
                    ' place.
                    NFil.FileDelete(item.FileName)
                    NFil.FileDelete(item.ImageInfo.XmlFile)
                    NFil.FileDelete(NFil.GetFullPath(FI.Directory.FullName, "Thumbnail\" + FI.Name))
                Catch ex As Exception

                End Try

            Next

            ' IDs are renumbered to match positions in Items, and the anchor is cleared, as after
            ' a patient move.
            For n As Integer = 0 To Me.Items.Count - 1
                Me.Items(n).ID = n
            Next
            Me.LastSelectedID = -1
            Me.SelectedAll(False)
        Else
            MessageBox.Show("削除するデータを選択して下さい", "")
        End If
    End Sub
    ''' <summary>
    ''' Only in PrintMode or DragMode, a left press clears the selection when single-select mode is
    ''' on, and records the drag start point.
    ''' </summary>
    Private Sub Image_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs)

        If Me.PrintMode = False And Me.DragMode = False Then
            Exit Sub
        End If

        If e.LeftButton = MouseButtonState.Pressed Then
            ' Clearing before the click handler runs means a click in single mode leaves only the
            ' clicked item selected.
            If Me.SelectedMode = SelectedModeENum.Single Then
                'シングルモードなら選択解除
                Me.SelectedAll(False)
            End If

            Dim myButton As Button = sender
            ' Read by Image_PreviewMouseMove to measure the drag distance.
            Me.startpoint = e.GetPosition(Nothing)

        End If

    End Sub

    ''' <summary>
    ''' A left-button release that reaches the control clears the selection and the flag for
    ''' swallowing the next click.
    ''' </summary>
    Private Sub NImageList_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Me.MouseLeftButtonUp
        Me.SelectedAll(False)
        Me.TouchMode = False
    End Sub

    ''' <summary>
    ''' Set by a touch on a tile so that Image_Click ignores the next click, which the same touch
    ''' produces.
    ''' </summary>
    Private TouchMode As Boolean = False

    ''' <summary>
    ''' Touch version of a click: toggles the item, sets the anchor on select, and marks the event
    ''' handled so the control's own TouchDown handler does not clear the selection again.
    ''' </summary>
    Private Sub Image_Touch(sender As Object, e As TouchEventArgs)

        If Me.PrintMode = True Then
            Exit Sub
        End If

        Dim b As Button
        Dim item As ImageListItem
        b = sender
        item = b.Tag

        ' In PrintMode the touch is ignored and TouchMode is not set, so the click that follows is
        ' ignored by Image_Click's own PrintMode check instead.
        If item.Selected Then
            item.Selected = False
        Else
            item.Selected = True
            Me.LastSelectedID = item.ID
        End If


        ' In DragMode a touch never leaves the item deselected, even if the toggle above just
        ' cleared it.
        If Me.DragMode = True Then
            If item.Selected = False Then
                item.Selected = True
            End If
            Dim dataObject = New DataObject("ImageItem", sender)

        End If
        Me.TouchMode = True

        e.Handled = True

    End Sub

    ''' <summary>
    ''' A two-finger tap opens the editor like a double click, and press-and-hold opens the tile's
    ''' context menu. Only tiles from the first Add overload have this handler, so the context menu
    ''' exists whenever it is used.
    ''' </summary>
    Private Sub Image_StylusSystemGesture(sender As Object, e As StylusSystemGestureEventArgs)
        Dim b As Button
        Select Case e.SystemGesture
            Case SystemGesture.TwoFingerTap
                Image_DoubleClick(sender, Nothing)
            Case SystemGesture.HoldEnter
                b = sender
                b.ContextMenu.IsOpen = True
                b.ContextMenu.PlacementTarget = b


        End Select

    End Sub


    ''' <summary>
    ''' Ctrl+A selects every item in DisplayedItems through SelectedAll.
    ''' </summary>
    Private Sub NImageList_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If (Keyboard.Modifiers And ModifierKeys.Control) AndAlso e.Key = Key.A Then
            'Ctrl + Aなら全てを選択
            Me.SelectedAll()
        End If

    End Sub

    ''' <summary>
    ''' Manipulation positions are reported relative to IL, and marking the event handled lets the
    ''' manipulation proceed without an outer element taking it.
    ''' </summary>
    Private Sub IL_ManipulationStarting(sender As Object, e As ManipulationStartingEventArgs) Handles IL.ManipulationStarting
        e.ManipulationContainer = IL
        e.Handled = True
    End Sub

    Private Offset As Double = 0
    ''' <summary>
    ''' One finger scrolls Scl vertically by the finger's movement. Two fingers turn the pinch scale
    ''' into a new value for the main window's thumbnail size slider.
    ''' </summary>
    Private Sub IL_ManipulationDelta(sender As Object, e As ManipulationDeltaEventArgs) Handles IL.ManipulationDelta
        If IL.TouchesOver.Count = 1 Then

            ' Truncated to whole units. An offset of exactly zero is treated as 1 so the clamping
            ' below behaves the same at the top.
            Dim V As Integer = Me.Scl.VerticalOffset

            If V = 0 Then
                V = 1
            End If

            V -= e.DeltaManipulation.Translation.Y * 1

            ' The offset is clamped to between 1 and one unit short of the bottom. Example: offset
            ' 300 and a finger moving down by 20 scroll to 280.
            If V <= 0 Then
                Me.Scl.ScrollToVerticalOffset(1)
            ElseIf V >= Me.Scl.ScrollableHeight Then
                Me.Scl.ScrollToVerticalOffset(Me.Scl.ScrollableHeight - 1)
            Else
                Me.Scl.ScrollToVerticalOffset(V)
            End If

        ElseIf IL.TouchesOver.Count = 2 Then
            ' Growth uses the larger axis scale and shrinking the smaller, so a pinch counts by
            ' its stronger direction.
            Dim _s As Single = Math.Max(e.DeltaManipulation.Scale.X, e.DeltaManipulation.Scale.Y)
            Dim _ss As Single = Math.Min(e.DeltaManipulation.Scale.X, e.DeltaManipulation.Scale.Y)
            Dim hig As Integer = 0
            Dim val As Integer = 0

            Dim x As Single

            ' The change is damped by 1.5. A pinch-out scale of 1.3 gives 1 + 0.3/1.5 = 1.2, and a
            ' pinch-in scale of 0.7 gives 1 - 0.3/1.5 = 0.8.
            If _s >= 1 Then
                x = 1 + ((_s - 1) / 1.5)
            Else
                x = 1 - ((1 - _ss) / 1.5)
            End If


            ' The target height is clamped to between 100 and 500 and mapped piecewise-linearly
            ' onto 0 to 100: 100 gives 0, 200 gives 50, and 500 gives 100. Example: ItemHeight 150
            ' times 1.2 is 180, which gives (180-100)/2 = 40, and a height of 300 gives 50 +
            ' 100/6, rounded to 67.
            If Me._ItemHeight * x >= 500 Then
                hig = 500
                val = 100
            ElseIf Me._ItemHeight * x <= 100 Then
                hig = 100
                val = 0
            Else
                hig = Me._ItemHeight * x
                If hig = 200 Then
                    val = 50
                ElseIf hig < 200 Then
                    val = (hig - 100) / 2
                Else
                    val = 50 + (hig - 200) / 6
                End If

            End If

            ' The new size reaches the list only through the slider; ItemHeight is not set here.
            MWindow.SliThumSize.Value = val
        End If


    End Sub

    ''' <summary>
    ''' A touch anywhere on the control closes any open tile context menu and clears the selection.
    ''' Touches on a tile are marked handled by Image_Touch, so they do not reach this handler.
    ''' </summary>
    Private Sub NImageList_TouchDown(sender As Object, e As TouchEventArgs) Handles Me.TouchDown
        For Each item As ImageListItem In Me.Items
            Dim btn As Button
            btn = item.Button
            ' Items from the second Add overload have no context menu.
            If btn.ContextMenu IsNot Nothing AndAlso btn.ContextMenu.IsOpen = True Then
                btn.ContextMenu.IsOpen = False
            End If

        Next
        Me.SelectedAll(False)

    End Sub


    ''' <summary>
    ''' Queues work on the UI thread that gives a visible, still-empty tile a picture: the 500
    ''' thumbnail when ItemHeight is above 200, otherwise the small one. The tile is then resized to
    ''' the picture's aspect ratio.
    ''' </summary>
    Private Sub SetThumnailImageInvoke(item As ImageListItem)

        Application.Current.Dispatcher.BeginInvoke(Sub()
                                                       ' Tiles that already show a picture or are collapsed
                                                       ' are left alone, so repeated filter changes do not
                                                       ' reload anything.
                                                       If item.Image.Source Is Nothing AndAlso item.MainBorder.Visibility = System.Windows.Visibility.Visible Then
                                                           ' The 200 threshold decides the thumbnail size.
                                                           ' Crossing it later does not replace a picture
                                                           ' already shown, because of the empty-source check
                                                           ' above.
                                                           If Me.ItemHeight > 200 Then
                                                               If item.BigThumbnailImage Is Nothing AndAlso (item.BigThumbnailImage IsNot item.Image.Source Or item.Image.Source Is Nothing) Then
                                                                   Dim bi As BitmapImage
                                                                   ' The thumbnail file is tried in turn from disk,
                                                                   ' then made from the original file. Only if both
                                                                   ' fail is the original decoded and re-saved as a
                                                                   ' temporary JPEG to make the thumbnail from.
                                                                   If NFil.FileExt(MakeThumbnail.GetThumFileName500(item.FileName)) = False AndAlso MakeThumbnail.GetThumImage500(item.FileName, MakeThumbnail.GetThumFileName500(item.FileName)) = False Then
                                                                       Try
                                                                           Using codecs As New RasterCodecs()
                                                                               Dim img As RasterImage = codecs.Load(item.FileName)
                                                                               If img IsNot Nothing Then
                                                                                   ' Reached when no thumbnail file exists and none can
                                                                                   ' be made. The picture is saved as a 24-bit-per-pixel
                                                                                   ' JPEG in a temporary file and the thumbnail is made
                                                                                   ' from that; the original file is left as it is.
                                                                                   Dim tmp As String = System.IO.Path.GetTempFileName()
                                                                                   codecs.Save(img, tmp, RasterImageFormat.Jpeg, 24)
                                                                                   MakeThumbnail.GetThumImage500(tmp, MakeThumbnail.GetThumFileName500(item.FileName))
                                                                                   NFil.FileDelete(tmp)
                                                                               End If
                                                                               img.Dispose()
                                                                           End Using
                                                                       Catch ex As Exception

                                                                       End Try
                                                                   End If

                                                                   ' When no thumbnail file could be produced,
                                                                   ' noimage.jpg from the application folder is shown
                                                                   ' instead, so the tile never stays empty.
                                                                   bi = New BitmapImage
                                                                   If NFil.FileExt(MakeThumbnail.GetThumFileName500(item.FileName)) Then
                                                                       Functions.ReadBitmapImageFromStream(bi, MakeThumbnail.GetThumFileName500(item.FileName))
                                                                   Else
                                                                       Functions.ReadBitmapImageFromStream(bi, NFil.GetFullPath(gr.GetApplicationFolder(), "noimage.jpg"))
                                                                   End If
                                                                   item.BigThumbnailImage = bi
                                                                   item.Image.Source = item.BigThumbnailImage
                                                                   ' Sized from pixel dimensions. Example: ItemHeight
                                                                   ' 240 and a 500x375 thumbnail give 240/375*500+16 =
                                                                   ' 336.
                                                                   item.MainBorder.Width = Me.ItemHeight / bi.PixelHeight * bi.PixelWidth + 16
                                                               Else
                                                                   ' Loaded by ChangeThumbnail while the item was hidden,
                                                                   ' so only the swap is left to do.
                                                                   item.Image.Source = item.BigThumbnailImage
                                                                   item.MainBorder.Width = Me.ItemHeight / item.BigThumbnailImage.PixelHeight * item.BigThumbnailImage.PixelWidth + 16
                                                               End If
                                                           ElseIf item.SmallThumbnailImage Is Nothing AndAlso (item.SmallThumbnailImage IsNot item.Image.Source Or item.Image.Source Is Nothing) Then
                                                               ' Same fallback order as the large path, using the
                                                               ' small thumbnail file name.
                                                               Dim bi As BitmapImage
                                                               If NFil.FileExt(MakeThumbnail.GetThumFileName(item.FileName)) = False AndAlso MakeThumbnail.GetThumImage(item.FileName, MakeThumbnail.GetThumFileName(item.FileName)) = False Then
                                                                   Try
                                                                       Using codecs As New RasterCodecs()
                                                                           Dim img As RasterImage = codecs.Load(item.FileName)
                                                                           If img IsNot Nothing Then
                                                                               ' Same temporary JPEG as the big-thumbnail path, for
                                                                               ' the small thumbnail.
                                                                               Dim tmp As String = System.IO.Path.GetTempFileName()
                                                                               codecs.Save(img, tmp, RasterImageFormat.Jpeg, 24)
                                                                               MakeThumbnail.GetThumImage(tmp, MakeThumbnail.GetThumFileName(item.FileName))
                                                                               NFil.FileDelete(tmp)
                                                                               img.Dispose()
                                                                           End If
                                                                       End Using
                                                                   Catch ex As Exception

                                                                   End Try
                                                               End If

                                                               ' As above, noimage.jpg stands in when no small
                                                               ' thumbnail file exists.
                                                               bi = New BitmapImage
                                                               If NFil.FileExt(MakeThumbnail.GetThumFileName(item.FileName)) Then
                                                                   Functions.ReadBitmapImageFromStream(bi, MakeThumbnail.GetThumFileName(item.FileName))
                                                               Else
                                                                   Functions.ReadBitmapImageFromStream(bi, NFil.GetFullPath(gr.GetApplicationFolder(), "noimage.jpg"))
                                                               End If
                                                               item.SmallThumbnailImage = bi
                                                               item.Image.Source = item.SmallThumbnailImage
                                                               item.MainBorder.Width = Me.ItemHeight / bi.PixelHeight * bi.PixelWidth + 16
                                                           End If
                                                       End If
                                                   End Sub)

    End Sub

    ''' <summary>
    ''' Synchronous form of the loader: it makes the thumbnail file if missing and loads it on the
    ''' calling thread. It does nothing if the tile already shows a picture, and it has no noimage
    ''' fallback or visibility check.
    ''' </summary>
    Public Sub SetThumnailImage(item As ImageListItem)

        'サムネがセットされていなければ
        If item.Image.Source Is Nothing Then
            Dim bi As New BitmapImage

            ' Above 200 the large thumbnail is used, otherwise the small one, and each is loaded
            ' only if its cached image is still empty.
            If Me.ItemHeight > 200 Then
                If item.BigThumbnailImage Is Nothing Then


                    If NFil.FileExt(MakeThumbnail.GetThumFileName500(item.FileName)) = False Then
                        MakeThumbnail.GetThumImage500(item.FileName, MakeThumbnail.GetThumFileName500(item.FileName))
                    End If

                    bi = New BitmapImage
                    Functions.ReadBitmapImageFromStream(bi, MakeThumbnail.GetThumFileName500(item.FileName))
                    item.BigThumbnailImage = bi
                    item.Image.Source = item.BigThumbnailImage
                End If
            Else
                If item.SmallThumbnailImage Is Nothing Then

                    'フォルダに該当のファイルがない場合つくる.
                    If NFil.FileExt(MakeThumbnail.GetThumFileName(item.FileName)) = False Then
                        MakeThumbnail.GetThumImage(item.FileName, MakeThumbnail.GetThumFileName(item.FileName))
                    End If

                    bi = New BitmapImage
                    Functions.ReadBitmapImageFromStream(bi, MakeThumbnail.GetThumFileName(item.FileName))
                    item.SmallThumbnailImage = bi
                    item.Image.Source = item.SmallThumbnailImage

                End If
            End If

            ' The width is taken from bi, which holds the freshly loaded picture only when one of
            ' the branches above loaded it.
            item.MainBorder.Width = ((Me.ItemHeight) / (bi.PixelHeight)) * (bi.PixelWidth) + 16

        End If

    End Sub

    ''' <summary>
    ''' Queued at ApplicationIdle by TimerCheck for each item. It swaps the cached large thumbnail
    ''' into visible tiles and resizes them; exceptions are ignored for that tile.
    ''' </summary>
    Private Sub SetBigThumnailImageInvoke(item As ImageListItem)
        Application.Current.Dispatcher.BeginInvoke(Sub()
                                                       ' Tiles still hidden keep their current picture.
                                                       ' SetThumnailImageInvoke swaps in the cached large
                                                       ' thumbnail when they are later shown.
                                                       If item.BigThumbnailImage IsNot Nothing And item.MainBorder.Visibility = System.Windows.Visibility.Visible Then
                                                           Try
                                                               item.Image.Source = item.BigThumbnailImage
                                                               item.MainBorder.Width = Me.ItemHeight / item.BigThumbnailImage.PixelHeight * item.BigThumbnailImage.PixelWidth + 16
                                                           Catch ex As Exception

                                                           End Try
                                                       End If
                                                   End Sub, DispatcherPriority.ApplicationIdle)
    End Sub
    ''' <summary>
    ''' Each tick stops the timer, then either swaps in all large thumbnails once every work item
    ''' has reported, or starts the timer for another one-second wait.
    ''' </summary>
    Private Sub TimerCheck(sender As Object, e As System.EventArgs)
        BigThumTim.Stop()
        ' Example: with 30 items, the swap runs on the first tick after ThreadItemEndCount reaches
        ' 30.
        If Me.ThreadItemCount <= Me.ThreadItemEndCount Then
            Parallel.ForEach(Me.Items, AddressOf SetBigThumnailImageInvoke)
        Else
            BigThumTim.Start()
        End If
    End Sub
End Class
