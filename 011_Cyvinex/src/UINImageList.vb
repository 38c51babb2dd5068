' Displays a scrollable list of image thumbnails, each a bordered button with a caption, and
' manages their selection, ordering, date filtering and sizing. Add builds an ImageListItem and
' its controls, the sort methods rebuild the IL panel from Items, and VisibleChange collapses
' entries by date. Each item's Selected setter keeps SelectedItems in step, whether selection
' comes from click, touch, Ctrl+A or a shift-range keyed by item ID, which equals the item's index
' in Items. ChangeThumbnail starts a one-second timer whose handler swaps visible thumbnails for
' larger cached ones. Touch gestures scroll the list or turn a pinch into a value for MWindow's
' SliThumSize slider.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading

Public Class UINImageList
    Inherits UserControl

    ''' <summary>
    ''' Per-entry state, holding the visual parts built by Add so that selection, sizing and
    ''' thumbnail swaps can reach them later.
    ''' </summary>
    Public Class ImageListItem
        Public Property Owner As UINImageList
        Private _Selected As Boolean = False
        ''' <summary>
        ''' Owner and TB must be assigned before this is set, because the setter reads both of them.
        ''' </summary>
        Public Property Selected As Boolean
            Get
                Return _Selected
            End Get
            Set(value As Boolean)
                _Selected = value
                ' Selecting swaps to the owner's highlight brushes and appends to SelectedItems
                ' only if absent, so repeated selection adds no duplicate. Deselecting restores
                ' the normal brushes and removes the entry.
                If value Then
                    Me.MainBorder.Background = Me.Owner.FindResource("BgColor2")
                    Me.TB.Foreground = Me.Owner.FindResource("ForeColor2")
                    If Me.Owner.SelectedItems.IndexOf(Me) < 0 Then Me.Owner.SelectedItems.Add(Me)
                Else
                    Me.MainBorder.Background = Me.Owner.FindResource("BgColor")
                    Me.TB.Foreground = Me.Owner.FindResource("ForeColor")
                    Me.Owner.SelectedItems.Remove(Me)
                End If
            End Set
        End Property
        ''' <summary>
        ''' Set to Items.Count at the moment of Add, so it equals the entry's index in Items until
        ''' Clear. The shift-range selection in Image_Click relies on this.
        ''' </summary>
        Public Property ID As Integer
        Public Property ImageInfo As ImageInfomation
        ''' <summary>
        ''' Both Add overloads assign the same Border here and to B, so hiding MainBorder hides the
        ''' element placed in IL.
        ''' </summary>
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

#Region "プロパティ"

    Public Enum SortOrderEnum
        [Date]
        Kind
    End Enum
    Private _SortOrder As SortOrderEnum
    ''' <summary>
    ''' Assigning it immediately re-sorts the panel, which also clears the selection.
    ''' </summary>
    Public WriteOnly Property SortOrder As SortOrderEnum
        Set(value As SortOrderEnum)
            _SortOrder = value
            If _SortOrder = SortOrderEnum.Date Then SortByDate() Else SortByKind()
        End Set
    End Property

    Public Enum SelectedModeENum
        [Single]
        Multi
    End Enum

    Private _SelectedMode As SelectedModeENum = SelectedModeENum.Multi
    Public Property SelectedMode As SelectedModeENum
        Get
            Return _SelectedMode
        End Get
        Set(value As SelectedModeENum)
            _SelectedMode = value
        End Set
    End Property

    Private _DateAll As Boolean
    ''' <summary>
    ''' Each assignment re-runs VisibleChange.
    ''' </summary>
    Public Property DateAll As Boolean
        Get
            Return Me._DateAll
        End Get
        Set(value As Boolean)
            Me._DateAll = value
            Me.VisibleChange()
        End Set
    End Property

    Private _Hyojibi As Date
    Public Property Hyojibi As Date
        Get
            Return Me._Hyojibi
        End Get
        Set(value As Date)
            Me._Hyojibi = value
            Me.VisibleChange()
        End Set
    End Property


    Private _BS As BaseSettingInfo
    ''' <summary>
    ''' Also pushed into UI, because the constructor creates UI before BS and gr have been assigned.
    ''' </summary>
    Public Property BS As BaseSettingInfo
        Get
            Return Me._BS
        End Get
        Set(value As BaseSettingInfo)
            Me._BS = value
            UI.BS = value
        End Set
    End Property

    Private _gr As GlobalRegistry
    Public Property gr As GlobalRegistry
        Get
            Return Me._gr
        End Get
        Set(value As GlobalRegistry)
            Me._gr = value
            UI.gr = value
        End Set
    End Property

    Private _MWindow As Picture
    Public Property MWindow As Picture
        Get
            Return Me._MWindow
        End Get
        Set(value As Picture)
            Me._MWindow = value
        End Set
    End Property

    Private _KaruteNo As String
    Public Property KaruteNo As String
        Get
            Return Me._KaruteNo
        End Get
        Set(value As String)
            Me._KaruteNo = value
        End Set
    End Property

    ''' <summary>
    ''' True scrolls sideways only and false scrolls vertically only.
    ''' </summary>
    Public WriteOnly Property HorizonalMode() As Boolean
        Set(ByVal value As Boolean)
            If value Then
                Scl.VerticalScrollBarVisibility = ScrollBarVisibility.Disabled
                Scl.HorizontalScrollBarVisibility = ScrollBarVisibility.Auto
            Else
                Scl.VerticalScrollBarVisibility = ScrollBarVisibility.Auto
                Scl.HorizontalScrollBarVisibility = ScrollBarVisibility.Disabled
            End If
        End Set
    End Property

    Private _MouseShiftMode As Boolean = False
    Public Property MouseShiftMode() As Boolean
        Get
            Return Me._MouseShiftMode
        End Get
        Set(value As Boolean)
            Me._MouseShiftMode = value
        End Set
    End Property


    ''' <summary>
    ''' Lets ChangeThumbnail start the large-thumbnail pass only once until Clear resets the flag.
    ''' </summary>
    Private _BigThumFlg As Boolean = False

    Private _ItemHeight As Double
    Public Property ItemHeight() As Double
        Get
            Return _ItemHeight
        End Get
        Set(ByVal value As Double)
            ' Resizes existing entries to keep each image's aspect ratio, using the small
            ' thumbnail's size. For example, height 120 and a 300x200 bitmap give a width of
            ' 120/200*300+16 = 196 and a height of 160.
            _ItemHeight = value
            For I = 0 To Me.Items.Count - 1
                With Items(I)
                    If .Image.Source IsNot Nothing Then
                        .MainBorder.Width = Me._ItemHeight / .BitmapImage.Height * .BitmapImage.Width + 16
                        .MainBorder.Height = Me._ItemHeight + 40
                    End If
                End With
            Next
        End Set
    End Property

    Private _Items As New List(Of ImageListItem)
    Public Property Items() As List(Of ImageListItem)
        Get
            Return _Items
        End Get
        Set(ByVal value As List(Of ImageListItem))
            _Items = value
        End Set
    End Property

    Private _SelectedItems As New List(Of ImageListItem)
    Public Property SelectedItems() As List(Of ImageListItem)
        Get
            Return _SelectedItems
        End Get
        Set(ByVal value As List(Of ImageListItem))
            _SelectedItems = value
        End Set
    End Property

    Private _LastSelectedID As Integer
    Public Property LastSelectedID() As Integer
        Get
            Return _LastSelectedID
        End Get
        Set(ByVal value As Integer)
            _LastSelectedID = value
        End Set
    End Property

    Public UI As UIHelper
#End Region

    ''' <summary>
    ''' Shows at most one Karte-type entry, the latest dated on or before Kijyunbi, because Exit For
    ''' stops after the first. It then shows every other entry dated exactly Kijyunbi, ordered by
    ''' type.
    ''' </summary>
    Public Shadows Sub SortByKarte(Kijyunbi As Date)

        Me.IL.Children.Clear()
        SelectedItems.Clear()
        LastSelectedID = -1

        For Each cImageListItem In From s In Items Where s.ImageInfo.ImageType = ImageTypeEnum.Karte And s.ImageInfo.ImageDate <= Kijyunbi Order By s.ImageInfo.ImageDate Descending
            IL.Children.Add(cImageListItem.B)
            Exit For
        Next
        For Each cImageListItem In From s In Items Where s.ImageInfo.ImageDate = Kijyunbi And s.ImageInfo.ImageType <> ImageTypeEnum.Karte Order By s.ImageInfo.ImageType
            IL.Children.Add(cImageListItem.B)
        Next

    End Sub

    Public Sub AllVisible(Bool As Boolean)
        For Each cImageListItem In Items
            If Bool Then
                cImageListItem.MainBorder.Visibility = Visibility.Visible
            Else
                cImageListItem.MainBorder.Visibility = Visibility.Collapsed
            End If
        Next
    End Sub

    ''' <summary>
    ''' Every entry starts collapsed and is made visible only if it passes the filter. With DateAll
    ''' off, only entries dated exactly Hyojibi show. With it on and PictureAllYear = 3, entries
    ''' dated more than three years before today are hidden. A PictureAllYear of zero or below shows
    ''' everything.
    ''' </summary>
    Public Shadows Sub VisibleChange()
        For Each cImageListItem In Me.Items
            Dim IsShown = True
            cImageListItem.MainBorder.Visibility = Visibility.Collapsed

            '表示対象においては
            If Not Me.DateAll Then
                If cImageListItem.ImageInfo.ImageDate <> _Hyojibi Then
                    IsShown = False
                End If
            Else
                'すべてなのじゃよ
                If BS.PictureAllYear > 0 AndAlso cImageListItem.ImageInfo.ImageDate < DateAdd(DateInterval.Year, BS.PictureAllYear * -1, Today) Then
                    IsShown = False
                End If
            End If

            If IsShown Then
                cImageListItem.MainBorder.Visibility = Visibility.Visible
            Else
                cImageListItem.MainBorder.Visibility = Visibility.Collapsed
            End If
        Next
    End Sub

    ''' <summary>
    ''' Changes only the items whose state differs, acting on every entry in Items whether it is
    ''' visible or not.
    ''' </summary>
    Public Sub SelectedAll(Optional Bool As Boolean = True)
        If Bool = False Then
            For Each cImageListItem In Items
                If cImageListItem.Selected Then
                    cImageListItem.Selected = False
                End If
            Next
        Else
            For Each cImageListItem In Items
                If cImageListItem.Selected = False Then
                    cImageListItem.Selected = True
                End If
            Next
        End If
    End Sub

    Public Sub New()
        InitializeComponent()

        ' The timer is only started by ChangeThumbnail, and TimerCheck stops it on the first tick,
        ' so each start gives a single pass after one second.
        AddHandler tim.Tick, AddressOf TimerCheck
        tim.Interval = New TimeSpan(0, 0, 1)

        UI = New UIHelper(Me.gr, Me.BS)

    End Sub

    ''' <summary>
    ''' Set by a touch toggle so that the Click raised by the same tap is ignored and the item is
    ''' not toggled back.
    ''' </summary>
    Dim TouchFlg As Boolean = False

    Private Sub Image_Touch(sender As Object, e As TouchEventArgs)
        Dim N As ImageListItem = DirectCast(DirectCast(sender, Button).Tag, ImageListItem)
        If N.Selected Then
            N.Selected = False
        Else
            N.Selected = True
            _LastSelectedID = N.ID
        End If
        TouchFlg = True
        ' Marking the touch as handled keeps it from bubbling to NImageList_TouchDown, which would
        ' clear the whole selection.
        e.Handled = True
    End Sub

    Private Sub Image_Click(sender As Object, e As RoutedEventArgs)
        If TouchFlg Then
            TouchFlg = False
            Exit Sub
        End If
        Dim N As ImageListItem = DirectCast(DirectCast(sender, Button).Tag, ImageListItem)
        ' A shift-range needs MouseShiftMode, Shift held and an existing anchor. Otherwise the
        ' click toggles the item, and selecting it makes it the new anchor.
        If MouseShiftMode Then
            If (Input.Keyboard.Modifiers And ModifierKeys.Shift) <> 0 Then

                If LastSelectedID = -1 Then
                    If N.Selected Then
                        N.Selected = False
                    Else
                        N.Selected = True
                        _LastSelectedID = N.ID
                    End If
                Else
                    ' The range covers Items indices, not the on-screen order, and leaves the
                    ' anchor unchanged. For example, anchor 5 and a click on ID 2 select items 2
                    ' through 5.
                    Dim MINNI, MAXXI As Integer
                    If Me.LastSelectedID > N.ID Then
                        MAXXI = Me.LastSelectedID
                        MINNI = N.ID
                    Else
                        MINNI = Me.LastSelectedID
                        MAXXI = N.ID
                    End If
                    For I = MINNI To MAXXI
                        Items(I).Selected = True
                    Next
                End If
            Else
                If N.Selected Then
                    N.Selected = False
                Else
                    N.Selected = True
                    _LastSelectedID = N.ID
                End If
            End If
        Else
            If N.Selected Then
                N.Selected = False
            Else
                N.Selected = True
                _LastSelectedID = N.ID
            End If
        End If
    End Sub

    ''' <summary>
    ''' Newest date first, then by file name without its folder. The panel is rebuilt, so the
    ''' selection and anchor are reset.
    ''' </summary>
    Public Shadows Sub SortByDate()
        Me.IL.Children.Clear()
        SelectedItems.Clear()
        LastSelectedID = -1
        For Each cImageListItem In From s In Items Order By s.ImageInfo.ImageDate Descending, IO.Path.GetFileName(s.FileName)
            IL.Children.Add(cImageListItem.B)
        Next
    End Sub

    Public Shadows Sub Sort()
        If _SortOrder = SortOrderEnum.Date Then SortByDate() Else SortByKind()
    End Sub

    ''' <summary>
    ''' Ordered by ImageType value, then by file name.
    ''' </summary>
    Public Shadows Sub SortByKind()
        Me.IL.Children.Clear()
        SelectedItems.Clear()
        LastSelectedID = -1
        For Each cImageListItem In From s In Items Order By s.ImageInfo.ImageType, IO.Path.GetFileName(s.FileName)
            IL.Children.Add(cImageListItem.B)
        Next
    End Sub

    Public Shadows Sub TouchModeChange()
        ' Needs the ScrollViewer's template to be applied. Each call doubles the current width
        ' again.
        Dim ScrollBar As System.Windows.Controls.Primitives.ScrollBar = Me.Scl.Template.FindName("PART_VerticalScrollBar", Me.Scl)
        Dim SB As System.Windows.Controls.Primitives.ScrollBar = ScrollBar
        ScrollBar.Width = SB.Width * 2
    End Sub

    ''' <summary>
    ''' Entries whose ImageInfo is not Visible are skipped. The border is only added to Items, not
    ''' to IL, so a sort must follow to display it.
    ''' </summary>
    Public Shadows Sub Add(Img As BitmapImage, FileName As String, II As ImageInfomation)
        If II.Visible = False Then Exit Sub
        Dim Ind As Integer = Me.Items.Count
        Dim CG As New Grid, NII As New ImageListItem, CJ1 As New ColumnDefinition, NIB As New Border, CJ2 As New RowDefinition, CJ3 As New RowDefinition
        Dim NIK As New Button, NIG As New Image, NIT As New TextBlock
        NIK.FocusVisualStyle = Nothing
        AddHandler NIK.Click, AddressOf Image_Click
        AddHandler NIK.TouchDown, AddressOf Image_Touch
        NII.BitmapImage = Img
        NII.MainBorder = NIB
        NII.Button = NIK
        NII.ID = Ind
        NII.Owner = Me
        NII.B = NIB
        NII.ImageInfo = II
        NII.Image = NIG
        NII.SmallThumbnailImage = Img
        NII.TB = NIT
        NIB.Name = "I" & Ind
        NIB.Tag = Ind
        NIB.CornerRadius = New CornerRadius(2)
        NIB.BorderBrush = FindResource("BorderColor")
        NIB.BorderThickness = New Thickness(1)
        ' Sized from the current ItemHeight with the same formula as the ItemHeight setter.
        NIB.Width = Me._ItemHeight / Img.Height * Img.Width + 16
        NIB.Height = Me._ItemHeight + 40
        NIB.Margin = New Thickness(0, 0, 8, 20)
        NIB.Background = Brushes.White
        NIB.Child = CG
        CJ3.Height = New GridLength(25)
        CG.ShowGridLines = False
        CG.ColumnDefinitions.Add(CJ1)
        CG.RowDefinitions.Add(CJ2)
        CG.RowDefinitions.Add(CJ3)
        NIK.Style = FindResource("ButtonStyle")
        NIG.Source = NII.SmallThumbnailImage
        NIK.Content = NIG
        NIK.Tag = NII
        Grid.SetColumn(NIK, 0)
        Grid.SetRow(NIK, 0)
        NIT.Style = FindResource("TBStyle")
        ' The caption is the image date with a two-digit year and unpadded month and day.
        NIT.Text = NII.ImageInfo.ImageDate.ToString("yy/M/d")
        Grid.SetColumn(NIT, 0)
        Grid.SetRow(NIT, 1)
        CG.Children.Add(NIK)
        CG.Children.Add(NIT)
        NII.FileName = FileName
        Items.Add(NII)

    End Sub


    ''' <summary>
    ''' Builds a new, unsaved entry from a file, with a 120-pixel thumbnail and a fresh
    ''' ImageInfomation whose SourceFile is Original. Unlike the other overload, it is placed in IL
    ''' at once.
    ''' </summary>
    Public Shadows Sub Add(FileName As String, Optional Original As String = "")
        Dim Ind As Integer = Me.Items.Count
        Dim CG As New Grid, NII As New ImageListItem, CJ1 As New ColumnDefinition, NIB As New Border, CJ2 As New RowDefinition, CJ3 As New RowDefinition
        Dim NIK As New Button, NIG As New Image, NIT As New TextBlock
        Dim SZ As Integer = 120
        Dim II As New ImageInfomation
        AddHandler NIK.Click, AddressOf Image_Click
        AddHandler NIK.TouchDown, AddressOf Image_Touch
        Dim Img As New BitmapImage
        Functions.ReadThumBitmapImageFromStream(Img, FileName, SZ)
        NII.BitmapImage = Img
        NII.MainBorder = NIB
        NII.Button = NIK
        NII.ID = Ind
        NII.Owner = Me
        NII.B = NIB
        NII.Image = NIG
        NII.SmallThumbnailImage = Img
        NII.TB = NIT
        NII.ImageInfo = II
        NII.NewFlg = True
        II.SourceFile = Original
        NIB.Name = "I" & Ind
        NIB.Tag = Ind
        NIB.Effect = FindResource("BorderEffect")
        NIB.CornerRadius = New CornerRadius(2)
        NIB.BorderBrush = FindResource("BorderColor")
        NIB.BorderThickness = New Thickness(1)
        ' Uses the fixed SZ of 120 rather than ItemHeight.
        NIB.Width = SZ / Img.Height * Img.Width + 16
        NIB.Height = SZ + 40
        NIB.Margin = New Thickness(0, 0, 8, 20)
        NIB.Background = Brushes.White
        NIB.Child = CG
        CJ3.Height = New GridLength(25)
        CG.ShowGridLines = False
        CG.ColumnDefinitions.Add(CJ1)
        CG.RowDefinitions.Add(CJ2)
        CG.RowDefinitions.Add(CJ3)
        NIK.Style = FindResource("ButtonStyle")
        NIG.Source = NII.SmallThumbnailImage
        NIK.Content = NIG
        NIK.Tag = NII
        Grid.SetColumn(NIK, 0)
        Grid.SetRow(NIK, 0)
        NIT.Style = FindResource("TBStyle")
        ' The caption shows the original file's name when one is given, otherwise the loaded
        ' file's name.
        If Original = "" Then
            NIT.Text = IO.Path.GetFileName(FileName)
        Else
            NIT.Text = IO.Path.GetFileName(Original)
        End If
        Grid.SetColumn(NIT, 0)
        Grid.SetRow(NIT, 1)
        CG.Children.Add(NIK)
        CG.Children.Add(NIT)
        NII.FileName = FileName
        Items.Add(NII)

        IL.Children.Add(NII.B)

    End Sub

    ''' <summary>
    ''' Also re-arms ChangeThumbnail for the next set of entries.
    ''' </summary>
    Public Shadows Sub Clear()
        Me.IL.Children.Clear()
        Items.Clear()
        SelectedItems.Clear()
        LastSelectedID = -1
        _BigThumFlg = False
    End Sub

    ''' <summary>
    ''' Runs once per Clear, and not at all when more entries are visible than the registry's
    ''' PICTURE_THUM_MAX_COUNT. Collapsed entries are not counted.
    ''' </summary>
    Public Shadows Sub ChangeThumbnail()
        If _BigThumFlg Then Exit Sub
        Dim C = 0
        For Each cII In Items
            If cII.MainBorder.Visibility = Visibility.Visible Then C += 1
        Next
        If C > Me.gr.regkey.GetValue("PICTURE_THUM_MAX_COUNT") Then Exit Sub

        _BigThumFlg = True
        tim.Start()
    End Sub

    Private tim As New DispatcherTimer
    ''' <summary>
    ''' For each visible entry without a large thumbnail, it writes one into a Thumbnail500 folder
    ''' beside the file and loads it. A folder or load error is swallowed, so that entry keeps its
    ''' small thumbnail.
    ''' </summary>
    Private Sub TimerCheck(sender As Object, e As EventArgs)
        tim.Stop()
        For Each cII In Items
            If cII.MainBorder.Visibility = Visibility.Visible Then
                If cII.BigThumbnailImage Is Nothing Then
                    Dim ItemFolder As String = IO.Path.GetDirectoryName(cII.FileName)
                    If Not NFol.FolderExt(NFil.GetFullPath(ItemFolder, "Thumbnail500")) Then
                        Try
                            IO.Directory.CreateDirectory(NFil.GetFullPath(ItemFolder, "Thumbnail500"))
                        Catch ex As Exception
                        End Try
                    End If
                    Dim ThumFile As String = NFil.GetFullPath(ItemFolder, "Thumbnail500\" & IO.Path.GetFileName(cII.FileName))
                    MakeThumbnail.GetThumImage500(cII.FileName, ThumFile)

                    Try
                        Dim BigImage As New BitmapImage
                        Functions.ReadBitmapImageFromStream(BigImage, ThumFile)
                        cII.BigThumbnailImage = BigImage


                    Catch ex As Exception

                    End Try
                End If
                ' The image is swapped only when a large thumbnail exists and is not already
                ' shown. Border sizes are left unchanged.
                If Not cII.Image.Source Is cII.BigThumbnailImage Then
                    If cII.BigThumbnailImage IsNot Nothing Then cII.Image.Source = cII.BigThumbnailImage
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Ctrl+A selects every entry.
    ''' </summary>
    Private Sub NImageList_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If (Input.Keyboard.Modifiers And ModifierKeys.Control) <> 0 Then
            If e.Key = Key.A Then
                SelectedAll(True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A touch that reaches the control clears the selection, since touches on item buttons are
    ''' marked handled in Image_Touch.
    ''' </summary>
    Private Sub NImageList_TouchDown(sender As Object, e As TouchEventArgs) Handles Me.TouchDown
        SelectedAll(False)
    End Sub

    Private Sub NImageList_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Me.MouseLeftButtonUp
        SelectedAll(False)
    End Sub

    Private startpoint As Point

    Private Sub IL_ManipulationStarting(sender As Object, e As ManipulationStartingEventArgs) Handles IL.ManipulationStarting
        ' Makes the manipulation's translations and scales relative to the IL panel.
        e.ManipulationContainer = IL
        e.Handled = True
    End Sub

    Private Sub IL_ManipulationDelta(sender As Object, e As ManipulationDeltaEventArgs) Handles IL.ManipulationDelta

        ' One finger scrolls by the opposite of the vertical drag. The offset is truncated to an
        ' integer, an offset of 0 is treated as 1, and the result is clamped between 1 and
        ' ScrollableHeight - 1.
        If IL.TouchesOver.Count = 1 Then
            Dim o As Integer = Me.Scl.VerticalOffset
            If o = 0 Then
                o = 1
            End If
            o -= e.DeltaManipulation.Translation.Y * 1
            If o <= 0 Then
                Me.Scl.ScrollToVerticalOffset(1)
            ElseIf o >= Me.Scl.ScrollableHeight Then
                Me.Scl.ScrollToVerticalOffset(Me.Scl.ScrollableHeight - 1)
            Else
                Me.Scl.ScrollToVerticalOffset(o)
            End If
        End If

        If IL.TouchesOver.Count = 2 Then

            ' Two fingers form a pinch. The larger axis scale is used when growing and the smaller
            ' one when shrinking, and the change is damped by 1.5. For example, a scale of 1.3
            ' gives dd = 1.2.
            Dim s As Single = Math.Max(e.DeltaManipulation.Scale.X, e.DeltaManipulation.Scale.Y)
            Dim r1 As Single = Math.Min(e.DeltaManipulation.Scale.X, e.DeltaManipulation.Scale.Y)
            Dim dd As Single
            Dim NByou, NRange As Integer
            NByou = 0 : NRange = 0
            If s >= 1 Then
                dd = 1 + (s - 1) / 1.5
            Else
                dd = 1 - (1 - r1) / 1.5
            End If

            ' The candidate height is clamped to 100 to 500 and mapped piecewise-linearly to a
            ' slider value: 100 gives 0, 200 gives 50 and 500 gives 100. For example, an
            ' ItemHeight of 150 and dd = 1.2 give 180, and (180-100)/2 = 40.
            If Me._ItemHeight * dd >= 500 Then
                NByou = 500
                NRange = 100
            ElseIf Me._ItemHeight * dd <= 100 Then
                NByou = 100
                NRange = 0
            Else
                NByou = _ItemHeight * dd
                If NByou = 200 Then
                    NRange = 50
                ElseIf NByou < 200 Then
                    NRange = (NByou - 100) / 2
                Else
                    NRange = 50 + (NByou - 200) / 6
                End If

            End If

            ' Only the slider is set here. ItemHeight itself is not changed by this handler.
            MWindow.SliThumSize.Value = NRange
        End If
    End Sub
End Class
