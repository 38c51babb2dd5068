' Shows two video players side by side and a thumbnail list whose items are dragged onto either
' player. The CmdK/CmdS toggles choose what the list shows: the caller's Lst items, captioned by
' date, or the standard videos read from Master\StdMovie.xml into Lst2, captioned by II.Biko and
' deletable. Each thumbnail is a Grid whose Tag holds its VideoItem, and the drag carries that
' Grid to the drop handlers. The drop handlers load the video into a LEADTOOLS PlayCtrl hosted
' through a WindowsFormsHost. Loop settings are kept in the loop buttons' Tag as "0" or "1", read
' from the registry on Loaded and written back on Closing, along with the standard list if any
' entry was deleted.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Shapes

Public Class WinVideo2

    ''' <summary>
    ''' Created in code rather than XAML because PlayCtrl is a Windows Forms control; each one is
    ''' wrapped in a WindowsFormsHost placed in HostGrid1 or HostGrid2.
    ''' </summary>
    Friend WithEvents PC1 As Leadtools.Multimedia.PlayCtrl
    Friend WithEvents PC2 As Leadtools.Multimedia.PlayCtrl
    Friend WithEvents Host1 As System.Windows.Forms.Integration.WindowsFormsHost
    Friend WithEvents Host2 As System.Windows.Forms.Integration.WindowsFormsHost

    Private _gr As GlobalRegistry
    Private _BS As BaseSettingInfo
    Private _KI As KanjyaItem
    Private _Codec As Leadtools.Codecs.RasterCodecs
    Private _Lst As New List(Of VideoItem)
    Private _Lst2 As New List(Of VideoItem)
    ''' <summary>
    ''' Window-relative mouse position recorded on MouseDown; Image_MouseMove measures drag distance
    ''' from it, so both must call GetPosition(Nothing).
    ''' </summary>
    Private startpoint As Point
    '標準ビデオリスト
    Dim VL As List(Of StdMovie)
    ''' <summary>
    ''' Set by DeleteClick; Closing saves VL back to StdMovie.xml only when this is True, so an
    ''' unchanged list is never rewritten.
    ''' </summary>
    Dim DFlg As Boolean = False
    ' True while a player's position is being copied to its slider.
    Dim PosFlg As Boolean = False

    Public Property gr() As GlobalRegistry
        Get
            Return _gr
        End Get
        Set(value As GlobalRegistry)
            _gr = value
        End Set
    End Property

    Public Property BS() As BaseSettingInfo
        Get
            Return _BS
        End Get
        Set(value As BaseSettingInfo)
            _BS = value
        End Set
    End Property

    Public Property KI() As KanjyaItem
        Get
            Return _KI
        End Get
        Set(value As KanjyaItem)
            _KI = value
        End Set
    End Property

    Public Property Codec() As Leadtools.Codecs.RasterCodecs
        Get
            Return _Codec
        End Get
        Set(value As Leadtools.Codecs.RasterCodecs)
            _Codec = value
        End Set
    End Property

    ''' <summary>
    ''' Items shown in the date-captioned view (CmdK); the caller fills this after construction, and
    ''' MakeList on Loaded picks it up.
    ''' </summary>
    Public Property Lst() As List(Of VideoItem)
        Get
            Return _Lst
        End Get
        Set(value As List(Of VideoItem))
            _Lst = value
        End Set
    End Property

    ''' <summary>
    ''' Standard-video items, filled by the constructor from VL; each one carries its StdMovie in SM
    ''' so it can be deleted.
    ''' </summary>
    Public Property Lst2() As List(Of VideoItem)
        Get
            Return _Lst2
        End Get
        Set(value As List(Of VideoItem))
            _Lst2 = value
        End Set
    End Property

    ''' <summary>
    ''' Only reachable from the Lst2 view, since PictureAdd hides the delete button in mode 1. The
    ''' item is removed from the panel, from Lst2 and from VL, and DFlg is set so the change is
    ''' saved on close.
    ''' </summary>
    Private Sub DeleteClick(sender As Object, e As RoutedEventArgs)

        If MessageBox.Show("このビデオを標準ビデオから削除してもよろしいですか", "確認", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.No Then Exit Sub

        ' The button sits directly in the item Grid built by PictureAdd, so the Grid's Tag is the
        ' VideoItem.
        Dim b As Button = CType(sender, Button)
        Dim g As Grid = CType(b.Parent, Grid)
        Dim v As VideoItem = CType(g.Tag, VideoItem)
        Dim sm As StdMovie = v.SM

        IL.Children.Remove(g)
        Lst2.Remove(g.Tag)
        VL.Remove(sm)
        DFlg = True

    End Sub

    ''' <summary>
    ''' Dispatches on the button's Name, so these strings must match the XAML names exactly,
    ''' including their mixed case. The loop buttons use Tag "1" for loop on (PlayCount 0) and "0"
    ''' for single play (PlayCount 1).
    ''' </summary>
    Private Sub CMd_Click(sender As Object, e As RoutedEventArgs) Handles CMdPlay1.Click, CMdStop1.Click, CmdLoop1.Click, CMdPlay2.Click, CmdStop2.Click, CmdLoop2.Click

        Dim b As Button = CType(sender, Button)
        Select Case b.Name
            Case "CMdPlay1"
                ' SourceFile stays empty until a drop has loaded a video, so Play does nothing
                ' before then.
                If Not PC1.SourceFile = "" Then PC1.Run()
            Case "CMdPlay2"
                If Not PC2.SourceFile = "" Then PC2.Run()
            Case "CmdLoop1"
                If CmdLoop1.Tag = "0" Then
                    CmdLoop1.Tag = "1"
                    PC1.PlayCount = 0
                Else
                    CmdLoop1.Tag = "0"
                    PC1.PlayCount = 1
                End If
            Case "CmdLoop2"
                If CmdLoop2.Tag = "0" Then
                    CmdLoop2.Tag = "1"
                    PC2.PlayCount = 0
                Else
                    CmdLoop2.Tag = "0"
                    PC2.PlayCount = 1
                End If
            Case "CMdStop1"
                PC1.[Stop]()
            Case "CmdStop2"
                PC2.[Stop]()
            Case Else
        End Select

    End Sub

    ''' <summary>
    ''' Stores the shared objects before InitializeComponent, because checking CmdK at the end of
    ''' this constructor builds the list.
    ''' </summary>
    Public Sub New(gr As GlobalRegistry, BS As BaseSettingInfo, KI As KanjyaItem, Codec As Leadtools.Codecs.RasterCodecs)

        _gr = gr
        _BS = BS
        _Codec = Codec
        _KI = KI

        '1------------------------------------------------------------
        ' この呼び出しは、デザイナーで必要です。
        InitializeComponent()

        '最初の表示を入れる場合はこの2行以下にコードを追加してください。
        Host1 = New System.Windows.Forms.Integration.WindowsFormsHost()
        ' Hosts start hidden and only become visible on the first successful drop, so an empty
        ' player area is not shown.
        Host2 = New System.Windows.Forms.Integration.WindowsFormsHost()

        Host1.AllowDrop = True
        Host2.AllowDrop = True

        PC1 = New Leadtools.Multimedia.PlayCtrl
        PC2 = New Leadtools.Multimedia.PlayCtrl

        PC1.VideoWindowSizeMode = Leadtools.Multimedia.SizeMode.Fit
        PC2.VideoWindowSizeMode = Leadtools.Multimedia.SizeMode.Fit

        Host1.Visibility = Visibility.Hidden
        Host2.Visibility = Visibility.Hidden
        Host1.Child = PC1
        Host2.Child = PC2

        HostGrid1.Children.Add(Host1)
        HostGrid2.Children.Add(Host2)

        ' A missing or unreadable file leaves VL as Nothing; it is then replaced by an empty list
        ' so deletion and saving still work.
        VL = CType(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder, "Master\StdMovie.xml"), GetType(List(Of StdMovie))), List(Of StdMovie))
        If VL Is Nothing Then VL = New List(Of StdMovie)

        For Each sm As StdMovie In VL

            ' jFile is the full path of the StdMovie's Jpeg and the thumbnail path starts empty.
            ' II comes from the StdMovie's XML file, and the drop handlers need II.SourceFile.
            Dim v As New VideoItem(NFil.GetFullPath(gr.GetBaseFolder, sm.Jpeg), "", CType(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder, sm.XML), GetType(ImageInfomation)), ImageInfomation))
            v.SM = sm
            Dim sFile As String = MakeThumbnail.GetThumFileName(NFil.GetFullPath(gr.GetBaseFolder, sm.Jpeg))

            ' If the cached thumbnail is missing, this tries to generate it. If that fails, the
            ' Jpeg itself is used as the displayed image.
            If Not NFil.FileExt(sFile) Then
                '取得元がある場合はつくる
                Dim loaded As Boolean = MakeThumbnail.GetThumImage(NFil.GetFullPath(gr.GetBaseFolder, sm.Jpeg), sFile)
                If loaded Then
                    v.tFile = sFile
                Else
                    '元動画を指す
                    v.tFile = NFil.GetFullPath(gr.GetBaseFolder, sm.Jpeg)
                End If
            Else
                v.tFile = sFile
            End If

            Lst2.Add(v)

        Next

        ' Selects the Lst view; the Checked handler rebuilds the list, and Loaded rebuilds it
        ' again.
        CmdK.IsChecked = True

    End Sub

    Public Sub New()

        ' この呼び出しは、デザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub

    ''' <summary>
    ''' Builds one list entry: a Grid tagged with the item, holding a 160x120 image with a caption
    ''' plus a top-right delete button. Mode 1 is the Lst view: date caption, hidden delete button.
    ''' Any other mode gives the Lst2 view: II.Biko caption, visible delete button.
    ''' </summary>
    Private Sub PictureAdd(Item As VideoItem, Mode As Integer)

        Dim g As New Grid
        Dim b As New Button
        Dim sp As New StackPanel
        Dim im As New Image
        Dim bi As BitmapImage = New BitmapImage

        b.Template = CType(FindResource("PictureDeleteButtonTemplate"), ControlTemplate)
        b.DataContext = FindResource("PictureDeleteImage")
        b.VerticalAlignment = Windows.VerticalAlignment.Top
        b.HorizontalAlignment = Windows.HorizontalAlignment.Right
        b.Margin = New Thickness(0, 10, 10, 0)
        b.Width = 20
        b.Height = 20
        If Mode = 1 Then
            b.Visibility = Windows.Visibility.Hidden
        Else
            b.Visibility = Windows.Visibility.Visible
        End If
        AddHandler b.Click, AddressOf DeleteClick

        ' Regenerates the thumbnail from jFile if tFile does not exist on disk, for example when
        ' the cache was removed after the constructor ran.
        If Not NFil.FileExt(Item.tFile) Then MakeThumbnail.GetThumImage(Item.jFile, Item.tFile)
        Functions.ReadBitmapImageFromStream(bi, Item.tFile)

        im.Source = bi
        im.Width = 160
        im.Height = 120
        im.Margin = New Thickness(5, 5, 5, 0)
        im.HorizontalAlignment = Windows.HorizontalAlignment.Center

        Dim tb As New TextBlock
        If Mode = 1 Then
            tb.Text = Item.II.ImageDate.ToString("yyyy/MM/dd")
        Else
            tb.Text = Item.II.Biko
        End If
        tb.Margin = New Thickness(0, 2, 0, 5)

        tb.FontFamily = New FontFamily("Meiryo")
        tb.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString("#333"))

        tb.FontSize = 14

        tb.HorizontalAlignment = Windows.HorizontalAlignment.Center

        ' Tag links the visual to its data; DeleteClick, both drop handlers and the drag code all
        ' read the VideoItem back from here.
        g.Tag = Item
        sp.Children.Add(im)
        sp.Children.Add(tb)
        g.Children.Add(sp)
        g.Children.Add(b)

        g.Margin = New Thickness(10, 10, 10, 0)
        IL.Children.Add(g)

        AddHandler g.MouseMove, AddressOf Image_MouseMove
        AddHandler g.MouseDown, AddressOf Image_MouseDown
        ' Registered with an explicit delegate type; touch drags start without the distance
        ' threshold used for the mouse.
        AddHandler g.TouchMove, New EventHandler(Of TouchEventArgs)(AddressOf Image_TouchMove)

    End Sub

    ''' <summary>
    ''' Starts a drag once the left button has moved past the system minimum distance from
    ''' startpoint. With a horizontal minimum of 4, a move of 5 pixels in X alone starts it.
    ''' </summary>
    Private Sub Image_MouseMove(sender As Object, e As MouseEventArgs)

        Dim Currentpos As Point = e.GetPosition(Nothing)
        Dim g As Grid = CType(sender, Grid)

        Dim diff As Vector = Me.startpoint - Currentpos

        ' Either X or Y must exceed the minimum drag distance, so a purely horizontal or vertical
        ' move also starts a drag. The drag data carries the Grid, not the VideoItem.
        If e.LeftButton = MouseButtonState.Pressed AndAlso (Math.Abs(diff.X) > SystemParameters.MinimumHorizontalDragDistance OrElse _
            Math.Abs(diff.Y) > SystemParameters.MinimumVerticalDragDistance) Then

            Dim v As VideoItem = CType(g.Tag, VideoItem)

            Dim dragData As DataObject = New DataObject("ImageItem", g)

            DragDrop.DoDragDrop(g, dragData, DragDropEffects.Copy)

        End If

    End Sub

    ''' <summary>
    ''' Marks the pressed entry as selected: every entry is reset to white, then the sender turns
    ''' blue. The cast assumes IL contains only Grids, which MakeList and PictureAdd guarantee.
    ''' </summary>
    Private Sub Image_MouseDown(sender As Object, e As MouseButtonEventArgs)

        If e.LeftButton = MouseButtonState.Pressed Then

            Me.startpoint = e.GetPosition(Nothing)

            '他のイメージを白に
            For Each c In IL.Children
                Dim g As Grid = CType(c, Grid)
                g.Background = New SolidColorBrush(Colors.White)
            Next

            Dim sGrid As Grid = CType(sender, Grid)
            sGrid.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#5393D7"))

        End If

    End Sub

    ''' <summary>
    ''' Highlights the touched entry the same way as MouseDown, then starts the drag at once on any
    ''' touch move.
    ''' </summary>
    Private Sub Image_TouchMove(sender As Object, e As TouchEventArgs)

        Dim g As Grid = CType(sender, Grid)
        Dim v As VideoItem = CType(g.Tag, VideoItem)

        '他のイメージを白に
        For Each c In IL.Children
            Dim bg As Grid = CType(c, Grid)
            bg.Background = New SolidColorBrush(Colors.White)
        Next

        Dim tg As Grid = CType(sender, Grid)
        tg.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#5393D7"))

        Dim dragData As DataObject = New DataObject("ImageItem", g)

        DragDrop.DoDragDrop(g, dragData, DragDropEffects.Copy)

    End Sub

    ''' <summary>
    ''' Makes CmdK and CmdS act as a pair of radio buttons: checking one unchecks the other and
    ''' rebuilds the list. A sender that reads unchecked is re-checked, which raises Checked again.
    ''' </summary>
    Private Sub CmdL_Checked(sender As Object, e As RoutedEventArgs) Handles CmdK.Checked, CmdS.Checked

        Dim btn As ToggleButton = CType(sender, ToggleButton)
        If btn.IsChecked = False Then
            btn.IsChecked = True
        Else
            If btn.Name = "CmdK" Then
                CmdS.IsChecked = False
            ElseIf btn.Name = "CmdS" Then
                CmdK.IsChecked = False
            End If
            MakeList()
        End If

    End Sub

    ''' <summary>
    ''' Players are stopped and disposed before their hosts. Host disposal errors are swallowed so
    ''' that saving the standard list and the loop settings still runs.
    ''' </summary>
    Private Sub WinVideo2_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        If Not PC1 Is Nothing Then
            PC1.Stop()
            PC1.Dispose()
        End If

        If Not PC2 Is Nothing Then
            PC2.Stop()
            PC2.Dispose()
        End If

        Try
            If Not Host1 Is Nothing Then
                Host1.Dispose()
                Host1 = Nothing
            End If
        Catch ex As Exception

        End Try

        Try
            If Not Host2 Is Nothing Then
                Host2.Dispose()
                Host2 = Nothing
            End If
        Catch ex As Exception

        End Try

        '標準ビデオ更新
        If DFlg Then GlobalRegistry.NXmlClass.SaveXmlClass(NFil.GetFullPath(gr.GetBaseFolder, "Master\StdMovie.xml"), VL, GetType(List(Of StdMovie)), False)

        ' The Tag values, "0" or "1", are the same strings Loaded reads back with a default of
        ' "1".
        SetRegData("MOVIE2_LOOP1", CmdLoop1.Tag, Microsoft.Win32.RegistryValueKind.String)
        SetRegData("MOVIE2_LOOP2", CmdLoop2.Tag, Microsoft.Win32.RegistryValueKind.String)

    End Sub

    ''' <summary>
    ''' One thumbnail entry. tFile is the image shown, and jFile is the source image whose folder
    ''' also holds the video named by II.SourceFile. SM is set only for standard videos.
    ''' </summary>
    Public Class VideoItem

        Public Property tFile() As String
            Get
                Return _tFile
            End Get
            Set(value As String)
                _tFile = value
            End Set
        End Property
        Private _tFile As String

        Public Property jFile() As String
            Get
                Return _jFile
            End Get
            Set(value As String)
                _jFile = value
            End Set
        End Property
        Private _jFile As String

        Public Property II() As ImageInfomation
            Get
                Return _II
            End Get
            Set(value As ImageInfomation)
                _II = value
            End Set
        End Property
        Private _II As ImageInfomation

        Public Property SM() As StdMovie
            Get
                Return _SM
            End Get
            Set(value As StdMovie)
                _SM = value
            End Set
        End Property
        Private _SM As StdMovie

        Public Sub New()

        End Sub

        Public Sub New(Filename As String, ThumFile As String, IInfo As ImageInfomation)
            _tFile = ThumFile
            _jFile = Filename
            _II = IInfo
        End Sub

    End Class

    ''' <summary>
    ''' Clears and refills the panel from whichever list the toggles select. Called on every toggle
    ''' change and on Loaded, so entries are rebuilt each time rather than reused.
    ''' </summary>
    Private Sub MakeList()

        IL.Children.Clear()

        If CmdK.IsChecked = True Then

            For Each i As VideoItem In Lst
                PictureAdd(i, 1)
            Next

        Else

            For Each i As VideoItem In Lst2
                PictureAdd(i, 2)
            Next

        End If

    End Sub

    ''' <summary>
    ''' Loop state defaults to on ("1") when the registry has no value. Only the loop-on case sets
    ''' PlayCount here; otherwise the player keeps its own default.
    ''' </summary>
    Private Sub WinVideo2_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        MakeList()
        CmdLoop1.Tag = GetRegData("MOVIE2_LOOP1", "1")
        CmdLoop2.Tag = GetRegData("MOVIE2_LOOP2", "1")

        If CmdLoop1.Tag = "1" Then
            PC1.PlayCount = 0
        End If

        If CmdLoop2.Tag = "1" Then
            PC2.PlayCount = 0
        End If


    End Sub

    ''' <summary>
    ''' Only drags carrying the "ImageItem" format, the Grid set by the list's drag code, are
    ''' accepted; anything else shows the no-drop cursor.
    ''' </summary>
    Private Sub HostGrid_DragEnter(sender As Object, e As DragEventArgs) Handles HostGrid1.DragEnter, HostGrid2.DragEnter

        If Not e.Data.GetDataPresent("ImageItem") Then
            e.Effects = DragDropEffects.None
        Else
            e.Effects = DragDropEffects.Copy
        End If

    End Sub

    ''' <summary>
    ''' The path played is the directory of jFile joined with II.SourceFile. If that file is not
    ''' found, the drop is ignored and the player is left as it was. PlayCount is
    ''' not set here; it keeps the value from Loaded or the loop button.
    ''' </summary>
    Private Sub HostGrid1_Drop(sender As Object, e As DragEventArgs) Handles HostGrid1.Drop

        If e.Data.GetDataPresent("ImageItem") Then
            Dim tg As Grid = CType(e.Data.GetData("ImageItem"), Grid)
            Dim v As VideoItem = CType(tg.Tag, VideoItem)

            ' The video path is the folder of jFile joined with II.SourceFile. For jFile
            ' ...\Movies\a.jpg, GetDirectoryName gives ...\Movies, which NFil.GetFullPath combines
            ' with SourceFile.
            If NFil.FileExt(NFil.GetFullPath(System.IO.Path.GetDirectoryName(v.jFile), v.II.SourceFile)) Then
                Host1.Visibility = Windows.Visibility.Visible
                PC1.SourceFile = NFil.GetFullPath(System.IO.Path.GetDirectoryName(v.jFile), v.II.SourceFile)
                PC1.Run()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Same as the first player's drop, except PlayCount is re-applied from CmdLoop2.Tag before
    ''' Run, so the loop setting holds for each newly dropped video.
    ''' </summary>
    Private Sub HostGrid2_Drop(sender As Object, e As DragEventArgs) Handles HostGrid2.Drop

        If e.Data.GetDataPresent("ImageItem") Then
            Dim tg As Grid = CType(e.Data.GetData("ImageItem"), Grid)
            Dim v As VideoItem = CType(tg.Tag, VideoItem)

            ' Ignores the drop when the video file is not found, leaving the current video and the
            ' host's visibility unchanged.
            If NFil.FileExt(NFil.GetFullPath(System.IO.Path.GetDirectoryName(v.jFile), v.II.SourceFile)) = False Then Exit Sub
            Host2.Visibility = Windows.Visibility.Visible
            PC2.SourceFile = NFil.GetFullPath(System.IO.Path.GetDirectoryName(v.jFile), v.II.SourceFile)
            If CmdLoop2.Tag = "1" Then
                PC2.PlayCount = 0
            Else
                PC2.PlayCount = 1
            End If
            PC2.Run()

        End If

    End Sub

    ''' <summary>
    ''' Setting the slider also raises Sli1_ValueChanged, which does not write this position back to
    ''' the player. The Slider keeps Value within its 0 to 10000 range.
    ''' </summary>
    Private Sub PC1_TrackingPositionChanged(sender As Object, e As Leadtools.Multimedia.TrackingPositionChangedEventArgs) Handles PC1.TrackingPositionChanged
        PosFlg = True
        Try
            Sli1.Value = e.position
        Finally
            PosFlg = False
        End Try
    End Sub

    ''' <summary>
    ''' PosFlg makes Sli2_ValueChanged ignore the change this update raises, so the slider follows
    ''' playback without seeking the player to where it already is.
    ''' </summary>
    Private Sub PC2_TrackingPositionChanged(sender As Object, e As Leadtools.Multimedia.TrackingPositionChangedEventArgs) Handles PC2.TrackingPositionChanged
        PosFlg = True
        Try
            Sli2.Value = e.position
        Finally
            PosFlg = False
        End Try
    End Sub

    ''' <summary>
    ''' Seeks only for user-driven changes, when PosFlg is False, and only while the player is
    ''' running. CInt rounds the Double value, so 2500.6 seeks to 2501.
    ''' </summary>
    Private Sub Sli1_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles Sli1.ValueChanged

        If Not PosFlg AndAlso PC1.State = Leadtools.Multimedia.PlayState.Running Then
            PC1.CurrentTrackingPosition = CInt(Sli1.Value)
        End If

    End Sub

    ''' <summary>
    ''' Mirrors Sli1_ValueChanged for the second player and relies on the same PosFlg guard.
    ''' </summary>
    Private Sub Sli2_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles Sli2.ValueChanged

        If Not PosFlg AndAlso PC2.State = Leadtools.Multimedia.PlayState.Running Then
            PC2.CurrentTrackingPosition = CInt(Sli2.Value)
        End If

    End Sub
End Class
