' Shows two lists of videos as thumbnails and plays any two of them side by side in two players.
' The constructor reads the command line for videos passed with -v and loads the standard video
' list, resolving for each video its sibling .jpg and .xml paths, its thumbnail names and its
' stored info. Two toggle buttons choose which list MakeList draws into the IL panel. Each
' thumbnail is a Grid whose Tag holds its item, and dragging it onto either host grid plays that
' video there. A timer and a flag per player keep each slider in step with its video while still
' letting user moves seek, and removals from the standard list are saved on close.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading

Partial Public Class MainWindow

    Public Property PlayMode As Boolean
    ''' <summary>
    ''' Starts at 1 and is replaced only by the -d option.
    ''' </summary>
    Public Property Device As Integer = 1
    Public Property gr As GlobalRegistry
    Public Property BS As BaseSettingInfo
    ''' <summary>
    ''' Set through gr.GetKanjya from the argument after -c, and stays Nothing without that option.
    ''' </summary>
    Public Property KI As KanjyaItem
    ''' <summary>
    ''' Window position of the last left mouse down on a thumbnail; Image_MouseMove measures the
    ''' drag distance from it.
    ''' </summary>
    Dim startpoint As Point
    ''' <summary>
    ''' Standard video list as loaded from gr; DeleteClick removes entries, and the closing handler
    ''' saves it back when DFlg is set.
    ''' </summary>
    Dim VL As List(Of StdMovie)

    ''' <summary>
    ''' One thumbnail entry: the video path, the paths derived from it and the info loaded from its
    ''' .xml file.
    ''' </summary>
    Class ThumItemClass
        ''' <summary>
        ''' Path of the .jpg beside the video with the same base name, so v\a.mp4 gives v\a.jpg.
        ''' </summary>
        Public Property Filename As String
        Public Property xFilename As String
        ''' <summary>
        ''' Full path of the video; every other path of the item is derived from it.
        ''' </summary>
        Public Property vFilename As String
        ''' <summary>
        ''' Thumbnail file names that MakeThumbnail derives from Filename; PictureAdd loads this
        ''' one.
        ''' </summary>
        Public Property tFilename As String
        Public Property t5Filename As String
        Public Property Img As BitmapImage
        Public Property Meisyo As String

        Public Property Satsueibi As DateTime
        Public Property II As ImageInfomation
        ''' <summary>
        ''' Set only for items of the standard list, so that DeleteClick can remove the matching VL
        ''' entry.
        ''' </summary>
        Public Property SM As StdMovie

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Used for -v arguments and for standard videos; the constructor fills in the derived
        ''' paths afterwards.
        ''' </summary>
        Public Sub New(v As String)
            vFilename = v
        End Sub
    End Class
    ''' <summary>
    ''' Set once a standard video has been removed, so that the list is saved on closing.
    ''' </summary>
    Dim DFlg As Boolean = False
    ''' <summary>
    ''' Videos given with -v on the command line, shown when CmdK is checked.
    ''' </summary>
    Public Property Lst As New List(Of ThumItemClass)
    ''' <summary>
    ''' Standard videos built from VL, shown when CmdS is checked.
    ''' </summary>
    Public Property Lst2 As New List(Of ThumItemClass)
    ''' <summary>
    ''' Each timer is started by its MediaOpened handler and updates the matching slider once a
    ''' second.
    ''' </summary>
    Private WithEvents T1 As New DispatcherTimer    '動画再生用タイマー
    Private WithEvents T2 As New DispatcherTimer    '動画再生用タイマー
    ''' <summary>
    ''' True while a tick handler writes the slider, so the ValueChanged handler does not seek.
    ''' </summary>
    Dim NotAction1 As Boolean = False
    Dim NotAction2 As Boolean = False


    Public Sub New()

        ' この呼び出しはデザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        gr = New GlobalRegistry(False, True, False, False)
        BS = gr.BS
        ' Any failure below ends the setup early with no message, and entries built so far stay in
        ' the lists.
        Try
            Dim Args As String() = Environment.GetCommandLineArgs()
            If Args.Length > 1 Then
                ' Index 0 is the program path, so options start at 1. An option's value is the
                ' next argument, which the loop also visits as an option but which matches no case
                ' unless it looks like one.
                For fCnt As Integer = 1 To Args.Length - 1
                    ' Lowercasing lets -C and -c match alike.
                    Dim CurPrm As String = StrConv(Args(fCnt), VbStrConv.Lowercase)
                    Select Case CurPrm
                        Case "-c", "/c"
                            If Args.Length > fCnt + 1 Then
                                KI = gr.GetKanjya(Args(fCnt + 1), False)
                            End If
                        Case "-v", "/v"
                            If Args.Length > fCnt + 1 Then
                                Lst.Add(New ThumItemClass(Args(fCnt + 1)))
                            End If
                        Case "-d", "/d"
                            If Args.Length > fCnt + 1 Then
                                ' A value that is not a number gives 0 rather than throwing, so
                                ' the rest of the constructor still runs.
                                Integer.TryParse(Args(fCnt + 1), Device)
                            End If
                    End Select
                Next
            End If

            'ここで標準ビデオのリストを読み込む
            VL = StdMovieList.Load(gr)
            For Each CurMov As StdMovie In VL
                ' Video paths in the list are resolved against the base folder that gr gives.
                Dim Wrk As New ThumItemClass(NFil.GetFullPath(gr.GetBaseFolder, CurMov.Video))
                Wrk.Filename = Path.Combine(Path.GetDirectoryName(Wrk.vFilename),
                                            Path.GetFileNameWithoutExtension(Wrk.vFilename) + ".jpg")
                Wrk.xFilename = Path.Combine(Path.GetDirectoryName(Wrk.vFilename),
                                            Path.GetFileNameWithoutExtension(Wrk.vFilename) + ".xml")
                Wrk.tFilename = MakeThumbnail.GetThumFileName(Wrk.Filename)
                Wrk.t5Filename = MakeThumbnail.GetThumFileName500(Wrk.Filename)
                Wrk.SM = CurMov
                Dim CurII As ImageInfomation = GlobalRegistry.NXmlClass.LoadXmlClass(Wrk.xFilename, GetType(ImageInfomation))  '情報クラスの読込
                ' A video without its info file is listed with an empty one.
                If CurII Is Nothing Then CurII = New ImageInfomation
                Wrk.Satsueibi = CurII.ImageDate
                Wrk.II = CurII
                Lst2.Add(Wrk)

            Next


            If Not Lst Is Nothing Then
                ' Items from -v arrive with only vFilename set, so the same paths and info are
                ' derived here as for the standard videos.
                For Each CL As ThumItemClass In Lst
                    CL.Filename = Path.Combine(Path.GetDirectoryName(CL.vFilename),
                                Path.GetFileNameWithoutExtension(CL.vFilename) + ".jpg")
                    CL.xFilename = Path.Combine(Path.GetDirectoryName(CL.vFilename),
                                Path.GetFileNameWithoutExtension(CL.vFilename) + ".xml")
                    CL.tFilename = MakeThumbnail.GetThumFileName(CL.Filename)
                    CL.t5Filename = MakeThumbnail.GetThumFileName500(CL.Filename)
                    Dim CurII As ImageInfomation = GlobalRegistry.NXmlClass.LoadXmlClass(CL.xFilename, GetType(ImageInfomation)) '情報クラスの読込
                    If CurII Is Nothing Then CurII = New ImageInfomation
                    CL.Satsueibi = CurII.ImageDate
                    CL.II = CurII
                Next
            End If

            ' Tick interval only; the MediaOpened handlers start the timers.
            T1.Interval = TimeSpan.FromSeconds(1.0)
            T2.Interval = TimeSpan.FromSeconds(1.0)
        Catch ex As Exception
            '異常の場合は特に何もしない
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the thumbnail panel from one list, chosen by the CmdK toggle: mode 1 for command
    ''' line videos, mode 2 for standard ones.
    ''' </summary>
    Private Sub MakeList()

        IL.Children.Clear()
        If CmdK.IsChecked = True Then
            For Each CurItem As ThumItemClass In Lst
                PictureAdd(CurItem, 1)
            Next
        Else
            For Each CurItem2 As ThumItemClass In Lst2
                PictureAdd(CurItem2, 2)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Builds one thumbnail tile, a Grid holding the image and caption with a delete button laid
    ''' over its top right corner. The Grid's Tag carries the item, which the drag and delete
    ''' handlers read back.
    ''' </summary>
    Private Sub PictureAdd(Item As ThumItemClass, Mode As Integer)
        Dim G1 As New Grid
        Dim ClosedButton As New Button

        '写真のコントロール
        Dim SP1 As New StackPanel
        Dim CIG As New Image
        Dim CIGi As New BitmapImage

        ClosedButton.Template = FindResource("PictureDeleteButtonTemplate")
        ClosedButton.DataContext = FindResource("PictureDeleteImage")
        ClosedButton.VerticalAlignment = VerticalAlignment.Top
        ClosedButton.HorizontalAlignment = HorizontalAlignment.Right
        ClosedButton.Margin = New Thickness(0, 10, 10, 0)
        ClosedButton.Width = 20
        ClosedButton.Height = 20
        ' The delete button shows only for standard videos, because deleting acts on the standard
        ' list.
        If Mode = 1 Then
            ClosedButton.Visibility = Visibility.Collapsed
        Else
            ClosedButton.Visibility = Visibility.Visible
        End If

        AddHandler ClosedButton.Click, AddressOf DeleteClick


        ' Loads the small thumbnail rather than the video's full .jpg.
        Functions.ReadBitmapImageFromStream(CIGi, Item.tFilename)
        CIG.Source = CIGi
        CIG.Width = 160
        CIG.Height = 120
        CIG.Margin = New Thickness(5, 5, 5, 0)
        CIG.HorizontalAlignment = HorizontalAlignment.Center


        Dim TextBlock1 As New TextBlock
        ' Command line videos are captioned with their shot date as yyyy/MM/dd, and standard ones
        ' with the Biko text from their info.
        If Mode = 1 Then
            TextBlock1.Text = Item.II.ImageDate.ToString("yyyy/MM/dd")
        Else
            TextBlock1.Text = Item.II.Biko
        End If
        TextBlock1.Margin = New Thickness(0, 2, 0, 5)
        TextBlock1.FontFamily = New FontFamily("Meiryo")
        TextBlock1.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString("#333"))
        TextBlock1.FontSize = 14
        TextBlock1.HorizontalAlignment = HorizontalAlignment.Center

        G1.Tag = Item

        SP1.Children.Add(CIG)
        SP1.Children.Add(TextBlock1)

        G1.Children.Add(SP1)
        G1.Children.Add(ClosedButton)

        G1.Margin = New Thickness(10, 10, 10, 0)
        IL.Children.Add(G1)

        ' Mouse drags wait for the threshold in Image_MouseMove, while touch drags start at once.
        AddHandler G1.MouseMove, AddressOf Image_MouseMove
        AddHandler G1.MouseDown, AddressOf Image_MouseDown
        AddHandler G1.TouchMove, AddressOf Image_TouchMove

    End Sub

    Private Sub Image_MouseMove(sender As Object, e As MouseEventArgs)

        Dim mousePos As Point = e.GetPosition(Nothing)
        Dim diff As Vector = startpoint - mousePos
        Dim G1 As Grid = sender
        If e.LeftButton = MouseButtonState.Pressed Then
            ' The drag starts once the mouse has passed the system threshold on either axis,
            ' measured from the window point stored on mouse down.
            If (Math.Abs(diff.X) > SystemParameters.MinimumHorizontalDragDistance) Or
            (Math.Abs(diff.Y) > SystemParameters.MinimumVerticalDragDistance) Then
                Dim dragData As ThumItemClass = G1.Tag

                ' The Grid itself is the payload under the ImageItem format, and the drop handlers
                ' read its Tag.
                Dim dragObj As New DataObject("ImageItem", G1)

                ' DoDragDrop returns only when the drag operation has ended.
                DragDrop.DoDragDrop(G1, dragObj, DragDropEffects.Copy)
            End If
        End If
    End Sub

    Private Sub Image_MouseDown(sender As Object, e As MouseButtonEventArgs)
        If e.LeftButton = MouseButtonState.Pressed Then
            ' Taken relative to the window, as in Image_MouseMove, so that the two points can be
            ' compared.
            startpoint = e.GetPosition(Nothing)
            ' Every child of IL is a tile Grid built by PictureAdd, so the cast holds; all are
            ' reset before the pressed tile is highlighted.
            For Each C1 As Grid In IL.Children
                C1.Background = New SolidColorBrush(Colors.White)
            Next

            Dim G1 As Grid = sender
            G1.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#5393D7"))

        End If
    End Sub

    ''' <summary>
    ''' Touch has no threshold check: any touch move highlights the tile and starts the drag.
    ''' </summary>
    Private Sub Image_TouchMove(sender As Object, e As TouchEventArgs)
        Dim G1 As Grid = sender
        Dim dragdata1 As ThumItemClass = G1.Tag
        '背景を変更して
        For Each C1 As Grid In IL.Children
            C1.Background = New SolidColorBrush(Colors.White)
        Next
        G1.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#5393D7"))
        Dim dragobj1 As New DataObject("ImageItem", G1)
        DragDrop.DoDragDrop(G1, dragobj1, DragDropEffects.Copy)

    End Sub

    ''' <summary>
    ''' Removes a standard video's tile, its Lst2 item and its VL entry, and writes StdVideo as
    ''' False to its .xml file at once, while the list itself is saved only on closing.
    ''' </summary>
    Private Sub DeleteClick(sender As Object, e As RoutedEventArgs)
        If MessageBox.Show("このビデオを標準ビデオから削除してもよろしいですか", "確認", MessageBoxButton.YesNo,
                           MessageBoxImage.Question) = MessageBoxResult.No Then Return
        Dim B1 As Button = sender
        ' The button's parent is the tile Grid, because PictureAdd adds it directly to that Grid.
        Dim G1 As Grid = B1.Parent
        Dim VTag As ThumItemClass = G1.Tag

        Dim CurMov As StdMovie = VTag.SM
        IL.Children.Remove(G1)
        Lst2.Remove(G1.Tag)

        VL.Remove(CurMov)

        VTag.II.StdVideo = False

        GlobalRegistry.NXmlClass.SaveXmlClass(VTag.xFilename, VTag.II, GetType(ImageInfomation), False, gr)

        DFlg = True
    End Sub

    ''' <summary>
    ''' Checking CmdK raises its Checked event, which draws the first list. The loop settings
    ''' default to on ("1") when nothing is stored.
    ''' </summary>
    Private Sub WinVideo2_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        CmdK.IsChecked = True
        CmdLoop1.Tag = Functions.GetRegData("MOVIE2_LOOP1", "1")
        CmdLoop2.Tag = Functions.GetRegData("MOVIE2_LOOP2", "1")
    End Sub

    ''' <summary>
    ''' The list is written only when DFlg shows a removal, but the loop settings are stored every
    ''' time.
    ''' </summary>
    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        'もし変更があったら
        If DFlg Then
            StdMovieList.Save(gr, VL)
        End If


        Functions.SetRegData("MOVIE2_LOOP1", CmdLoop1.Tag, Microsoft.Win32.RegistryValueKind.String)
        Functions.SetRegData("MOVIE2_LOOP2", CmdLoop2.Tag, Microsoft.Win32.RegistryValueKind.String)
    End Sub

    ''' <summary>
    ''' Makes CmdK and CmdS act as a pair: checking one unchecks the other and redraws the list.
    ''' Unchecked is not handled, so unchecking the other button does not re-enter here.
    ''' </summary>
    Private Sub CmdL_Checked(sender As Object, e As RoutedEventArgs) Handles CmdK.Checked, CmdS.Checked
        Dim CT As Primitives.ToggleButton = sender
        If CT.IsChecked = False Then
            CT.IsChecked = True
            Return
        End If

        If CT.Name = "CmdK" Then
            CmdS.IsChecked = False
        ElseIf CT.Name = "CmdS" Then
            CmdK.IsChecked = False
        End If
        MakeList()
    End Sub

    ''' <summary>
    ''' Play starts a player only if it has a source, and stop pauses while keeping the position.
    ''' The loop buttons keep their state as "0" or "1" in Tag, which the MediaEnded handlers read
    ''' and the closing handler saves.
    ''' </summary>
    Private Sub CMd_Click(sender As Object, e As RoutedEventArgs) Handles CMdPlay1.Click, CMdStop1.Click, CmdLoop1.Click, CMdPlay2.Click, CmdStop2.Click, CmdLoop2.Click
        Dim B As Button = sender
        Select Case B.Name
            Case "CMdPlay1"
                If Video1.Source IsNot Nothing Then
                    Video1.Play()
                End If
            Case "CMdPlay2"
                If Video2.Source IsNot Nothing Then
                    Video2.Play()
                End If
            Case "CmdLoop1"
                If CmdLoop1.Tag = "0" Then
                    CmdLoop1.Tag = "1"
                Else
                    CmdLoop1.Tag = "0"
                End If
            Case "CmdLoop2"
                If CmdLoop2.Tag = "0" Then
                    CmdLoop2.Tag = "1"
                Else
                    CmdLoop2.Tag = "0"
                End If
            Case "CMdStop1"
                Video1.Pause()
            Case "CmdStop2"
                Video2.Pause()
        End Select
    End Sub

    ''' <summary>
    ''' Accepts only drags that carry the ImageItem format, which the thumbnail tiles create.
    ''' </summary>
    Private Sub HostGrid_DragEnter(sender As Object, e As DragEventArgs) Handles HostGrid1.DragEnter, HostGrid2.DragEnter
        If Not (e.Data.GetDataPresent("ImageItem")) Then
            e.Effects = DragDropEffects.None
        Else
            e.Effects = DragDropEffects.Copy
        End If
    End Sub

    ''' <summary>
    ''' Shows the player in place of its placeholder image and starts the dropped video; a later
    ''' drop replaces the previous video.
    ''' </summary>
    Private Sub HostGrid1_Drop(sender As Object, e As DragEventArgs) Handles HostGrid1.Drop
        If e.Data.GetDataPresent("ImageItem") Then
            Dim CG As Grid = e.Data.GetData("ImageItem")
            Dim CTag As ThumItemClass = CG.Tag
            Video1.Visibility = Visibility.Visible
            Video1.Source = New Uri(CTag.vFilename)
            Video1.Play()
            Image1.Visibility = Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' Same as HostGrid1_Drop, for the second player.
    ''' </summary>
    Private Sub HostGrid2_Drop(sender As Object, e As DragEventArgs) Handles HostGrid2.Drop
        If e.Data.GetDataPresent("ImageItem") Then
            Dim CG As Grid = e.Data.GetData("ImageItem")
            Dim CTag As ThumItemClass = CG.Tag
            Video2.Visibility = Visibility.Visible
            Video2.Source = New Uri(CTag.vFilename)
            Video2.Play()
            Image2.Visibility = Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' With looping on, the video rewinds to the start and plays again; otherwise the player stays
    ''' at the end.
    ''' </summary>
    Private Sub Video1_MediaEnded(sender As Object, e As RoutedEventArgs) Handles Video1.MediaEnded
        If CmdLoop1.Tag = "1" Then
            Video1.Position = TimeSpan.Zero
            Video1.Play()
        End If
    End Sub

    Private Sub Video2_MediaEnded(sender As Object, e As RoutedEventArgs) Handles Video2.MediaEnded
        If CmdLoop2.Tag = "1" Then
            Video2.Position = TimeSpan.Zero
            Video2.Play()
        End If
    End Sub

    ''' <summary>
    ''' Writes progress as a fraction of the length, so 30 s into a 120 s video sets the slider to
    ''' 0.25.
    ''' </summary>
    Private Sub T1_Tick(sender As Object, e As EventArgs) Handles T1.Tick
        'ここで表示処理をする
        If Video1.Source Is Nothing Then Return

        ' A zero length would divide by zero, and a newly dropped video has no length until it has
        ' opened, so the slider is left as it is.
        If Video1.NaturalDuration.HasTimeSpan AndAlso Video1.NaturalDuration.TimeSpan.TotalSeconds > 0 Then
            NotAction1 = True
            Sli1.Value = Video1.Position.TotalSeconds / Video1.NaturalDuration.TimeSpan.TotalSeconds
            NotAction1 = False
        End If

    End Sub

    ''' <summary>
    ''' Same as T1_Tick, for the second player.
    ''' </summary>
    Private Sub T2_Tick(sender As Object, e As EventArgs) Handles T2.Tick
        'ここで表示処理をする
        If Video2.Source Is Nothing Then Return
        If Video2.NaturalDuration.HasTimeSpan AndAlso Video2.NaturalDuration.TimeSpan.TotalSeconds > 0 Then
            NotAction2 = True
            Sli2.Value = Video2.Position.TotalSeconds / Video2.NaturalDuration.TimeSpan.TotalSeconds
            NotAction2 = False
        End If
    End Sub

    ''' <summary>
    ''' The timer starts only once the media has opened and its length can be known, and it keeps
    ''' running after that.
    ''' </summary>
    Private Sub Video1_MediaOpened(sender As Object, e As RoutedEventArgs) Handles Video1.MediaOpened
        T1.Start()
    End Sub

    Private Sub Video2_MediaOpened(sender As Object, e As RoutedEventArgs) Handles Video2.MediaOpened
        T2.Start()
    End Sub

    Private Sub Sli1_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles Sli1.ValueChanged
        ' The tick handler moves the slider itself. This guard keeps that move from being read as
        ' a user seek, which would set the position the video already has.
        ' No position to seek to before a video has opened.
        If NotAction1 OrElse Not Video1.NaturalDuration.HasTimeSpan Then Return
        ' Turns the fraction back into time as the reverse of T1_Tick, so 0.25 of a 120 s video
        ' seeks to 30 s.
        Video1.Position = TimeSpan.FromSeconds(Sli1.Value * Video1.NaturalDuration.TimeSpan.TotalSeconds)
    End Sub

    ''' <summary>
    ''' Same as Sli1_ValueChanged, for the second player.
    ''' </summary>
    Private Sub Sli2_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles Sli2.ValueChanged
        If NotAction2 OrElse Not Video2.NaturalDuration.HasTimeSpan Then Return
        Video2.Position = TimeSpan.FromSeconds(Sli2.Value * Video2.NaturalDuration.TimeSpan.TotalSeconds)
    End Sub
End Class
