' Handles part of MainWindow's screen behaviour. It switches the grid rows, columns, IL settings
' and button sets between the normal mode and the layout modes. It picks the display date through
' two dialogs, changes KI from a dialog or the tKarute box, and fills layout frames from an item's
' SetInfomation paths. SetWindowLayout drives OperationButtonVisibleChange. Window size events
' choose one of two DropArea sizes and reposition every frame in LayoutBorderList. DirectPrint
' chains SetLayout, SetWindowLayout, SetSetPicture and the print handler in that order.
' ImageResize and GetLayoutSavePosition are aspect-ratio fit helpers.
Imports System.Data.OleDb
Imports System.Data
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Imports SMDBClass
Imports Microsoft.Win32
Imports MasterData

Imports Leadtools
Imports Leadtools.Codecs
Imports Leadtools.ImageProcessing

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Returns a new bicubic-resized copy that fits inside NewWidth x NewHeight with the aspect
    ''' ratio kept; a Nothing image gives Nothing. The side with the larger shrink ratio limits the
    ''' size. Example: 800x600 into 400x400 gives 800/400=2 against 600/400=1.5, so the width branch
    ''' runs and the result is 400x300.
    ''' </summary>
    Private Function ImageResize(ByRef image As RasterImage, NewWidth As Integer, NewHeight As Integer) As RasterImage
        If image Is Nothing Then Return Nothing
        Dim _img As RasterImage = image

        Dim resizecommand As New ResizeCommand
        ' Bicubic interpolation for the scaling.
        resizecommand.Flags = RasterSizeFlags.Bicubic
        '' New Sizeから Destenation Imageを作成する

        If (image.Width / NewWidth) <= (image.Height / NewHeight) Then
            ' Height-limited case: the height is exactly NewHeight and the width scales by the
            ' same factor. The Double result is converted to Integer when passed, so fractional
            ' pixels are rounded.
            resizecommand.DestinationImage = New RasterImage(RasterMemoryFlags.Conventional, (NewHeight / image.Height * image.Width), NewHeight, _img.BitsPerPixel, _img.Order, _img.ViewPerspective, _img.GetPalette, IntPtr.Zero, 0)
        Else
            resizecommand.DestinationImage = New RasterImage(RasterMemoryFlags.Conventional, NewWidth, (NewWidth / image.Width * image.Height), _img.BitsPerPixel, _img.Order, _img.ViewPerspective, _img.GetPalette, IntPtr.Zero, 0)
        End If

        ' Run fills the DestinationImage prepared above, which is what gets returned.
        resizecommand.Run(_img)

        Return resizecommand.DestinationImage
    End Function

    ''' <summary>
    ''' Computes where an ImgW x ImgH image lands inside frame r when fitted without distortion. It
    ''' starts from the whole frame and shrinks only the excess dimension, placing it by bp. Equal
    ''' aspect ratios return the frame unchanged. Example: frame 0,0,400,300 with an 800x400 image:
    ''' 2 &gt; 1.33, so Height = 400/800*400 = 200, and MiddleCenter gives Y = (300-200)/2 = 50.
    ''' </summary>
    Private Function GetLayoutSavePosition(ByVal bp As LayoutPosition, ByVal ImgW As Integer, ByVal ImgH As Integer, ByVal r As PictureRectange) As System.Drawing.Rectangle

        Dim rtn As New System.Drawing.Rectangle

        rtn.X = r.X
        rtn.Y = r.Y
        rtn.Width = r.W
        rtn.Height = r.H

        ' The image is wider than the frame: the width fills r and only the vertical position
        ' depends on bp. Top positions keep Y = r.Y.
        If (ImgW / ImgH > r.W / r.H) Then
            '画像のほうが横長
            If (bp = LayoutPosition.BottomCenter Or bp = LayoutPosition.BottomLeft Or bp = LayoutPosition.BottomRight) Then
                ' Bottom alignment: the scaled height is pushed down so its lower edge meets the
                ' frame's lower edge.
                rtn.Y = r.Y + r.H - (r.W / ImgW * ImgH)
                rtn.Height = (r.W / ImgW * ImgH)
            ElseIf (bp = LayoutPosition.MiddleCenter Or bp = LayoutPosition.MiddleLeft Or bp = LayoutPosition.MiddleRight) Then
                rtn.Y = r.Y + ((r.H - (r.W / ImgW * ImgH)) / 2)
                rtn.Height = (r.W / ImgW * ImgH)
            Else
                rtn.Height = (r.W / ImgW * ImgH)
            End If
        ElseIf (ImgW / ImgH < r.W / r.H) Then
            '画像のほうが縦長
            If (bp = LayoutPosition.BottomCenter Or bp = LayoutPosition.MiddleCenter Or bp = LayoutPosition.TopCenter) Then
                ' The image is taller than the frame. Example: frame 400x300 with a 300x600 image
                ' gives Width = 300/600*300 = 150, and a Center position gives X = (400-150)/2 =
                ' 125. Left positions keep X = r.X.
                rtn.Width = (r.H / ImgH * ImgW)
                rtn.X = r.X + ((r.W - rtn.Width) / 2)
            ElseIf (bp = LayoutPosition.BottomRight Or bp = LayoutPosition.MiddleRight Or bp = LayoutPosition.TopRight) Then
                rtn.Width = (r.H / ImgH * ImgW)
                rtn.X = r.X + r.W - rtn.Width
            Else
                rtn.Width = (r.H / ImgH * ImgW)
            End If

        End If

        Return rtn

    End Function

    ''' <summary>
    ''' Guard for handlers that need KI: when it is Nothing it shows the message, moves focus to
    ''' tKarute and returns False, so the caller exits.
    ''' </summary>
    Private Function CheckKanjya() As Boolean

        If KI Is Nothing Then
            MessageBox.Show("患者を選択して下さい")
            tKarute.Focus()
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Sets the whole screen arrangement in one call. If TopIL and BottomIL are both True, TopIL
    ''' wins because of the ElseIf. KeepILHeight leaves the slider and item height as they are.
    ''' PicSwitch False is applied last and overrides the button mode chosen by TopLayout.
    ''' </summary>
    Private Sub SetWindowLayout(ByVal Bottom As Boolean, ByVal TopIL As Boolean, ByVal TopLayout As Boolean, _
                                ByVal BottomIL As Boolean, ByVal BottomFIL As Boolean, Optional ByVal LayoutDrop As Boolean = False, _
                                Optional ByVal FolderClose As Boolean = False, Optional ByVal PicSwitch As Boolean = True, Optional ByVal KeepILHeight As Boolean = False)
        '下段の高さ変更
        If Bottom Then
            ' The lower row grows by FIL.ScrollHeight on top of the fixed 190 so that the scroll
            ' area is not cut off.
            MainPanel.RowDefinitions(1).Height = New GridLength(190 + FIL.ScrollHeight)
        Else
            MainPanel.RowDefinitions(1).Height = New GridLength(0)
        End If
        ' With neither placement only Visibility changes; the other IL settings keep whatever the
        ' previous mode set.
        If TopIL = False And BottomIL = False Then
            'ILを表示しない
            IL.Visibility = System.Windows.Visibility.Hidden
        ElseIf TopIL = True Then
            '上のイメージリストを表示
            IL.Visibility = System.Windows.Visibility.Visible
            IL.HorizonalMode = False
            IL.DragMode = False
            IL.Margin = New System.Windows.Thickness(12, 0, 0, 0)
            IL.AllowDrop = True
            IL.SelectedMode = NImageList.SelectedModeENum.Multi
            IL.ScrollMode = False
            ' Each mode resets the slider and item height to its own defaults unless KeepILHeight
            ' asks to keep them.
            If KeepILHeight = False Then
                SliThumSize.Value = 50
                IL.ItemHeight = 200
            End If

            ' Row 0 with ZIndex 1 draws IL above the other content of that row.
            Grid.SetRow(IL, 0)
            Panel.SetZIndex(IL, 1)
            ' The margins are updated for the items present at this moment.
            For Each item As NImageList.ImageListItem In IL.Items
                item.MainBorder.Margin = New System.Windows.Thickness(0, 0, 8, 20)
            Next
        ElseIf BottomIL = True Then
            IL.Visibility = System.Windows.Visibility.Visible
            IL.IsManipulationEnabled = False
            IL.Margin = New System.Windows.Thickness(0)
            IL.HorizonalMode = True
            IL.DragMode = True
            IL.AllowDrop = False
            IL.ScrollMode = True
            IL.SelectedMode = NImageList.SelectedModeENum.Single
            If KeepILHeight = False Then
                SliThumSize.Value = 10
                IL.ItemHeight = 120
            End If
            Grid.SetRow(IL, 1)
            Panel.SetZIndex(IL, 1)
            ' CmdFolderClose is raised above IL, which now sits in the same row with ZIndex 1.
            Panel.SetZIndex(CmdFolderClose, 2)
            For Each item As NImageList.ImageListItem In IL.Items
                item.MainBorder.Margin = New System.Windows.Thickness(0, 5, 8, 0)
            Next

        End If

        If TopLayout = True Then
            DropArea.Visibility = System.Windows.Visibility.Visible
            OperationButtonVisibleChange(2)
            CmdLayoutClose.Visibility = System.Windows.Visibility.Visible
        Else
            DropArea.Visibility = System.Windows.Visibility.Hidden
            OperationButtonVisibleChange(1)
            CmdLayoutClose.Visibility = System.Windows.Visibility.Hidden
            ' Leaving layout mode discards the frames placed in DropArea and its Tag.
            DropArea.Children.Clear()
            DropArea.Tag = Nothing
        End If

        If BottomFIL = True Then
            FIL.Visibility = System.Windows.Visibility.Visible
        Else
            FIL.Visibility = System.Windows.Visibility.Hidden
        End If

        If LayoutDrop Then
            ' Column 1 is 160 wide only for LayoutDrop; otherwise it collapses to zero.
            MainPanel.ColumnDefinitions(1).Width = New GridLength(160)
        Else
            MainPanel.ColumnDefinitions(1).Width = New GridLength(0)
        End If

        If FolderClose Then
            CmdFolderClose.Visibility = System.Windows.Visibility.Visible
        Else
            CmdFolderClose.Visibility = System.Windows.Visibility.Hidden
        End If

        ' Mode 3 replaces the mode 1 or 2 set above, which is why this check comes after the
        ' TopLayout block.
        If PicSwitch = False Then OperationButtonVisibleChange(3)

    End Sub

    ''' <summary>
    ''' Mode 1 shows the export, copy, delete, flip, rotate and CmdPFusen buttons and hides the
    ''' layout buttons. Mode 2 hides the first group and shows all five layout buttons. Mode 3 is
    ''' like mode 2 but keeps CmdLayoutKanjya and CmdLayoutFolder hidden. Any other value changes
    ''' nothing.
    ''' </summary>
    Private Sub OperationButtonVisibleChange(ByVal Mode As Integer)

        If Mode = 1 Then
            '通常モード
            CmdPExport.Visibility = System.Windows.Visibility.Visible
            CmdPFileCopy.Visibility = System.Windows.Visibility.Visible
            CmdPImageCopy.Visibility = System.Windows.Visibility.Visible
            CmdPAll.Visibility = System.Windows.Visibility.Visible
            CmdPDelete.Visibility = System.Windows.Visibility.Visible

            CmdPLRHanten.Visibility = System.Windows.Visibility.Visible
            CmdPUDHanten.Visibility = System.Windows.Visibility.Visible
            CmdPHanten.Visibility = System.Windows.Visibility.Visible
            CmdKaitenR90.Visibility = System.Windows.Visibility.Visible
            CmdKaitenL90.Visibility = System.Windows.Visibility.Visible
            CmdKaiten180.Visibility = System.Windows.Visibility.Visible
            CmdPFusen.Visibility = System.Windows.Visibility.Visible

            CmdLayoutSave.Visibility = System.Windows.Visibility.Hidden
            CmdLayoutPrint.Visibility = System.Windows.Visibility.Hidden

            CmdLayoutKanjya.Visibility = System.Windows.Visibility.Hidden
            CmdLayoutFolder.Visibility = System.Windows.Visibility.Hidden
            CmdLayoutAuto.Visibility = System.Windows.Visibility.Hidden
        ElseIf Mode = 2 Then
            CmdPExport.Visibility = System.Windows.Visibility.Hidden
            CmdPFileCopy.Visibility = System.Windows.Visibility.Hidden
            CmdPImageCopy.Visibility = System.Windows.Visibility.Hidden
            CmdPAll.Visibility = System.Windows.Visibility.Hidden
            CmdPDelete.Visibility = System.Windows.Visibility.Hidden

            CmdPLRHanten.Visibility = System.Windows.Visibility.Hidden
            CmdPUDHanten.Visibility = System.Windows.Visibility.Hidden
            CmdPHanten.Visibility = System.Windows.Visibility.Hidden
            CmdKaitenR90.Visibility = System.Windows.Visibility.Hidden
            CmdKaitenL90.Visibility = System.Windows.Visibility.Hidden
            CmdKaiten180.Visibility = System.Windows.Visibility.Hidden
            CmdPFusen.Visibility = System.Windows.Visibility.Hidden

            CmdLayoutSave.Visibility = System.Windows.Visibility.Visible
            CmdLayoutPrint.Visibility = System.Windows.Visibility.Visible

            CmdLayoutKanjya.Visibility = System.Windows.Visibility.Visible
            CmdLayoutFolder.Visibility = System.Windows.Visibility.Visible
            CmdLayoutAuto.Visibility = System.Windows.Visibility.Visible

        ElseIf Mode = 3 Then
            CmdPExport.Visibility = System.Windows.Visibility.Hidden
            CmdPFileCopy.Visibility = System.Windows.Visibility.Hidden
            CmdPImageCopy.Visibility = System.Windows.Visibility.Hidden
            CmdPAll.Visibility = System.Windows.Visibility.Hidden
            CmdPDelete.Visibility = System.Windows.Visibility.Hidden

            CmdPLRHanten.Visibility = System.Windows.Visibility.Hidden
            CmdPUDHanten.Visibility = System.Windows.Visibility.Hidden
            CmdPHanten.Visibility = System.Windows.Visibility.Hidden
            CmdKaitenR90.Visibility = System.Windows.Visibility.Hidden
            CmdKaitenL90.Visibility = System.Windows.Visibility.Hidden
            CmdKaiten180.Visibility = System.Windows.Visibility.Hidden
            CmdPFusen.Visibility = System.Windows.Visibility.Hidden

            CmdLayoutSave.Visibility = System.Windows.Visibility.Visible
            CmdLayoutPrint.Visibility = System.Windows.Visibility.Visible

            CmdLayoutKanjya.Visibility = System.Windows.Visibility.Hidden
            CmdLayoutFolder.Visibility = System.Windows.Visibility.Hidden
            CmdLayoutAuto.Visibility = System.Windows.Visibility.Visible

        End If

    End Sub

    ''' <summary>
    ''' Toggles IL.DateAll, keeping CmdDateAll.Tag as "1"/"0" in step. A Tag other than "1",
    ''' including an unset one, switches it on. When it is on, tDate gets the same grey for
    ''' background and text, so the date is greyed out.
    ''' </summary>
    Private Sub CmdDateAll_Click(sender As Object, e As RoutedEventArgs) Handles CmdDateAll.Click
        If CmdDateAll.Tag = "1" Then
            CmdDateAll.Tag = "0"
            IL.DateAll = False
            tDate.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#FFF"))
            tDate.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString("#333"))
        Else
            CmdDateAll.Tag = "1"
            IL.DateAll = True
            tDate.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#CCC"))
            tDate.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString("#CCC"))
        End If


    End Sub

    ''' <summary>
    ''' Offers a calendar marked with the dates present in IL.Items. On confirmation it leaves
    ''' all-dates mode, so the chosen day takes effect, and writes it to tDate as yyyy/MM/dd.
    ''' </summary>
    Private Sub CmdCal_Click(sender As Object, e As RoutedEventArgs) Handles CmdCal.Click
        If CheckKanjya() = False Then Exit Sub

        Dim dlist As New List(Of Date)

        For Each imgitem As NImageList.ImageListItem In IL.Items
            dlist.Add(imgitem.ImageInfo.ImageDate)
        Next

        ' Items sharing an identical Date value collapse to one entry before being added to
        ' UI.SelectedList.
        dlist = dlist.Distinct().ToList

        For Each K As Date In dlist
            UI.SelectedList.Add(K)
        Next

        UI.Owner = Me
        ' tDate.Text is converted implicitly from String to the date property.
        UI.SelectedDate = tDate.Text

        If UI.ShowCalendar() Then
            If IL.DateAll Then
                IL.DateAll = False
                CmdDateAll.Tag = "0"
                tDate.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#FFF"))
                tDate.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString("#333"))
            End If
            tDate.Text = UI.SelectedDate.ToString("yyyy/MM/dd")
            IL.Hyojibi = UI.SelectedDate

        End If

    End Sub

    ''' <summary>
    ''' The same flow as CmdCal_Click but with WinDateSelect. Here the dates are passed without
    ''' removing duplicates.
    ''' </summary>
    Private Sub CmdDate_Click(sender As Object, e As RoutedEventArgs) Handles CmdDate.Click

        If CheckKanjya() = False Then Exit Sub

        Dim d As New WinDateSelect
        d.Owner = Me

        For Each imgitem As NImageList.ImageListItem In IL.Items
            d.DateList.Add(imgitem.ImageInfo.ImageDate)
        Next

        If d.ShowDialog = True Then
            If IL.DateAll Then
                IL.DateAll = False
                CmdDateAll.Tag = "0"
                tDate.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#FFF"))
                tDate.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString("#333"))
            End If
            tDate.Text = d.SelectedDate
            ' CDate parses the text with the current culture's date rules.
            IL.Hyojibi = CDate(d.SelectedDate)
        End If

    End Sub


    ''' <summary>
    ''' Opens WinKanjya preloaded with a fresh lookup of the current KI. On OK, a Nothing record or
    ''' an empty KaruteNo clears the screen. Otherwise the result becomes KI and Nenrei is
    ''' recomputed from Tanjyobi. SetPatient gets True only when the number differs from the one
    ''' held before the dialog.
    ''' </summary>
    Private Sub CmdKanjya_Click(sender As Object, e As RoutedEventArgs) Handles CmdKanjya.Click
        Dim d As New WinKanjya

        ' Stays "" when no KI was set, so any selection with a number counts as a change.
        Dim ltKaruteNo As String = ""
        If KI Is Nothing = False Then
            ltKaruteNo = KI.KaruteNo
            d.KI = gr.GetKanjya(KI.KaruteNo, True)
        End If

        d.WindowStartupLocation = System.Windows.WindowStartupLocation.CenterOwner
        d.Owner = Me
        d.WindowMode = True
        If d.ShowDialog = True Then

            If d.KI Is Nothing = True Then
                CmdClear_Click(CmdClear, Nothing)
            ElseIf String.IsNullOrEmpty(d.KI.KaruteNo) Then
                CmdClear_Click(CmdClear, Nothing)
            Else
                KI = d.KI
                KI.Nenrei = gr.GetAge(KI.Tanjyobi)
                If ltKaruteNo = KI.KaruteNo Then
                    SetPatient(KI, False)
                Else
                    SetPatient(KI, True)
                End If
            End If

        End If

    End Sub

    Private Sub MainWindow_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged

        WindowSizeChange()

    End Sub

    ''' <summary>
    ''' State changes such as maximize and restore go through the same size check as ordinary
    ''' resizing.
    ''' </summary>
    Private Sub MainWindow_StateChanged(sender As Object, e As EventArgs) Handles Me.StateChanged
        WindowSizeChange()
    End Sub

    ''' <summary>
    ''' Shows the scroll buttons when LeftGrid is shorter than MenuHeight, or half of it when
    ''' LeftPanel is 300 wide. DropArea takes 840x640 when the window is at least 1200x980,
    ''' otherwise 630x390.
    ''' </summary>
    Private Sub WindowSizeChange()
        If LeftPanel.Width = 300 Then
            If LeftGrid.ActualHeight < (MenuHeight / 2) Then
                CmdSCDown.Visibility = System.Windows.Visibility.Visible
                CmdSCUp.Visibility = System.Windows.Visibility.Visible
            Else
                CmdSCDown.Visibility = System.Windows.Visibility.Hidden
                CmdSCUp.Visibility = System.Windows.Visibility.Hidden
            End If
        Else
            If LeftGrid.ActualHeight < MenuHeight Then
                CmdSCDown.Visibility = System.Windows.Visibility.Visible
                CmdSCUp.Visibility = System.Windows.Visibility.Visible
            Else
                CmdSCDown.Visibility = System.Windows.Visibility.Hidden
                CmdSCUp.Visibility = System.Windows.Visibility.Hidden
            End If

        End If

        If Me.ActualHeight >= 980 And Me.ActualWidth >= 1200 Then
            ' The width check makes LayoutSizeChange run only when the size class changes, not on
            ' every resize event.
            If DropArea.Width <> 840 Then
                DropArea.Width = 840
                DropArea.Height = 640
                LayoutSizeChange(True)
            End If
        Else
            If DropArea.Width <> 630 Then
                DropArea.Width = 630
                DropArea.Height = 390
                LayoutSizeChange(False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs only while DropArea is visible. Each frame's Tag supplies two placements: WinSXGA for
    ''' the large area and WinXGA for the small one. The chosen one is copied into Win and applied.
    ''' Frames holding neither an Image nor a TextBlock are moved but not resized.
    ''' </summary>
    Private Sub LayoutSizeChange(ByVal Bigflg As Boolean)
        '横幅変更中のサイズ変更
        If DropArea.Visibility = System.Windows.Visibility.Visible Then
            For Each imgarea As Border In LayoutBorderList
                Dim ppi As PicturePositionItem = imgarea.Tag
                If Bigflg Then
                    ppi.Win = ppi.WinSXGA
                Else
                    ppi.Win = ppi.WinXGA
                End If

                Canvas.SetLeft(imgarea, ppi.Win.X)
                Canvas.SetTop(imgarea, ppi.Win.Y)

                If TypeOf (imgarea.Child) Is Controls.Image Then
                    Dim img As Controls.Image = imgarea.Child
                    imgarea.Width = ppi.Win.W
                    imgarea.Height = ppi.Win.H

                ElseIf TypeOf (imgarea.Child) Is TextBlock Then
                    Dim tb As TextBlock = imgarea.Child
                    imgarea.Width = ppi.Win.W
                    imgarea.Height = ppi.Win.H
                    ' Text scales with the box's shorter side. Example: a 200x40 box gives 40*0.7
                    ' = 28, and a 30x90 box gives 30*0.6 = 18.
                    If ppi.Win.W > ppi.Win.H Then
                        tb.FontSize = ppi.Win.H * 0.7
                    Else
                        tb.FontSize = ppi.Win.W * 0.6
                    End If
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' One handler for both buttons, told apart by Name. Any button other than CmdSCDown scrolls to
    ''' the top.
    ''' </summary>
    Private Sub CmdSC_Click(sender As Object, e As RoutedEventArgs) Handles CmdSCUp.Click, CmdSCDown.Click
        Dim bt As Button = sender
        If bt.Name = "CmdSCDown" Then
            LeftSC.ScrollToBottom()
        Else
            LeftSC.ScrollToTop()
        End If
    End Sub

    ''' <summary>
    ''' Only the "ImageItem" format gets the Copy effect. With no KI the handler returns before
    ''' setting any effect.
    ''' </summary>
    Private Sub ImgDropArea_DragEnter(sender As Object, e As DragEventArgs) Handles ImgDropArea.DragEnter
        If KI Is Nothing Then Exit Sub

        If e.Data.GetDataPresent("ImageItem") Then
            e.Effects = DragDropEffects.Copy
        Else
            e.Effects = DragDropEffects.None
        End If
    End Sub


    ''' <summary>
    ''' Prints a saved layout item again. The item's PrintXMLFile must be set and must exist under
    ''' the base folder's Master\Layout; otherwise a message is shown. The PicturePosition is loaded
    ''' from that file. The jpg and pdf paths share its folder and base name, so "A.xml" gives
    ''' "A.jpg" and "A.pdf". The order matters: SetSetPicture fills the frames LayoutBorderList
    ''' holds after SetLayout, and the print handler runs last with CmdLayoutPrint as sender.
    ''' </summary>
    Public Sub DirectPrint(ByVal item As NImageList.ImageListItem)

        If item.ImageInfo.PrintXMLFile = "" Then
            MessageBox.Show("古いレイアウト写真なので、直接印刷は使用できません(Not set xmlfile)")
            Exit Sub
        End If

        '浮いた吹き出しなどは表現できないため設定を一旦クリア
        SwitchSummaryDisp(False, False)


        Dim PrintFile As System.IO.FileInfo

        If NFil.FileExt(NFil.GetFullPath(gr.GetBaseFolder, "Master\Layout\" & item.ImageInfo.PrintXMLFile)) = False Then
            MessageBox.Show("古いレイアウト写真なので、直接印刷は使用できません(Not find xmlfile)")
            Exit Sub
        Else
            PrintFile = New System.IO.FileInfo(NFil.GetFullPath(gr.GetBaseFolder, "Master\Layout\" & item.ImageInfo.PrintXMLFile))
        End If

        PP = GlobalRegistry.NXmlClass.LoadXmlClass(PrintFile.FullName, GetType(PicturePosition))
        PP.JpegName = NFil.GetFullPath(PrintFile.Directory.FullName, Path.GetFileNameWithoutExtension(PrintFile.Name) & ".jpg")
        PP.PDFPath = NFil.GetFullPath(PrintFile.Directory.FullName, Path.GetFileNameWithoutExtension(PrintFile.Name) & ".pdf")
        PP.PPXMLFile = PrintFile.Name

        SetLayout(PP)

        ' Lower row on, no upper IL, layout on, lower IL on, FIL hidden, layout column shown, no
        ' folder close, PicSwitch False for mode 3 buttons, default thumbnail height.
        SetWindowLayout(True, False, True, True, False, True, False, False, False)

        ' Automatic layout is switched off so the frames keep the item's own pictures.
        CmdLayoutAuto.IsChecked = False
        CmdLayoutAuto.Tag = "0"
        SetSetPicture(item)
        CmdLayout_Click(CmdLayoutPrint, Nothing)

    End Sub

    Private Sub ImgDropArea_Drop(sender As Object, e As DragEventArgs) Handles ImgDropArea.Drop

        If e.Data.GetDataPresent("ImageItem") Then
            ' The dragged data is a Button whose Tag carries the item.
            Dim btn As Button = CType(e.Data.GetData("ImageItem"), Button)
            Dim item As NImageList.ImageListItem = btn.Tag
            SetSetPicture(item)
        End If

    End Sub

    ''' <summary>
    ''' Fills the layout frames in order from the item's SetInfomation entries, stopping at
    ''' whichever list is shorter. Example: 4 frames and 3 entries give c = 2, so indices 0 to 2 are
    ''' filled. An empty list on either side gives c = -1 and the loop does not run. Empty entries
    ''' leave their frame untouched.
    ''' </summary>
    Private Sub SetSetPicture(ByVal item As NImageList.ImageListItem)
        Dim c As Integer = 0
        If item.ImageInfo.SetInfomation Is Nothing Then Exit Sub
        If LayoutBorderList Is Nothing Then Exit Sub

        If LayoutBorderList.Count > item.ImageInfo.SetInfomation.Length Then
            c = item.ImageInfo.SetInfomation.Length - 1
        Else
            c = LayoutBorderList.Count - 1
        End If

        For i As Integer = 0 To c
            If item.ImageInfo.SetInfomation(i) <> "" Then
                Dim bm As New Media.Imaging.BitmapImage
                Dim image As Controls.Image
                ' An existing Image child is reused; any other child, such as a TextBlock, is
                ' replaced by a new Image.
                If TypeOf (LayoutBorderList(i).Child) Is Controls.Image Then
                    image = LayoutBorderList(i).Child
                Else
                    image = New Controls.Image
                    LayoutBorderList(i).Child = image
                End If
                Dim itemdata As New NImageList.ImageListItem
                ' Entries are resolved against the folder that gr.GetPatientFolder returns for KI,
                ' so KI must be set.
                itemdata.FileName = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), item.ImageInfo.SetInfomation(i))
                Dim Xmlfile As String = NFil.GetFullPath(Path.GetDirectoryName(itemdata.FileName), Path.GetFileNameWithoutExtension(itemdata.FileName) & ".xml")
                Dim II As ImageInfomation = Nothing
                ' The side-car xml shares the picture's base name. When it is absent, ImageInfo
                ' stays Nothing.
                If NFil.FileExt(Xmlfile) Then
                    II = GlobalRegistry.NXmlClass.LoadXmlClass(Xmlfile, GetType(ImageInfomation))
                End If
                itemdata.ImageInfo = II

                ' The frame shows the thumbnail file rather than the full picture, and the Tag
                ' keeps the full path and info.
                Dim tn As String = MakeThumbnail.GetThumFileName(itemdata.FileName)
                ReadBitmapImageFromStream(bm, tn)
                image.Source = bm
                image.Tag = itemdata
            End If
        Next

    End Sub


    ''' <summary>
    ''' On Enter, numeric text is looked up. gr.LastError is shown only when the registry value
    ''' DEBUG is 1. A result whose KanjyaMei is empty counts as not found, and the box reverts to
    ''' the current KI's number or is emptied. A found record replaces KI and SetPatient runs with
    ''' True. Non-numeric or empty input also reverts.
    ''' </summary>
    Private Sub tKarute_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles tKarute.KeyDown
        If e.Key = Input.Key.Enter Then
            If tKarute.Text <> "" AndAlso IsNumeric(tKarute.Text) Then
                Dim kc As KanjyaItem = gr.GetKanjya(tKarute.Text, False)

                If gr.LastError <> "" Then
                    If gr.regkey.GetValue("DEBUG", 0) = 1 Then MessageBox.Show(gr.LastError)
                End If

                If kc.KanjyaMei = "" Then
                    If KI Is Nothing = False Then
                        tKarute.Text = gr.GetPatientNo(KI.KaruteNo)
                    Else
                        tKarute.Text = ""
                    End If
                Else
                    KI = kc
                    tKarute.Text = gr.GetPatientNo(KI.KaruteNo)
                    SetPatient(KI, True)
                End If
            Else
                If KI Is Nothing = False Then
                    tKarute.Text = gr.GetPatientNo(KI.KaruteNo)
                Else
                    tKarute.Text = ""
                End If

            End If

        End If
    End Sub

    Private Sub CmdClose_Click(sender As Object, e As RoutedEventArgs) Handles CmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Empties IL before SetPatient(Nothing, True) and returns focus to the number box.
    ''' </summary>
    Private Sub CmdClear_Click(sender As Object, e As RoutedEventArgs) Handles CmdClear.Click
        IL.Clear()
        SetPatient(Nothing, True)

        tKarute.Focus()
    End Sub

    ''' <summary>
    ''' Discards uncommitted typing. The box is emptied without KI, and it is reset to KI's number
    ''' when the two differ after gr.GetPatientNo formatting.
    ''' </summary>
    Private Sub tKarute_LostFocus(sender As Object, e As RoutedEventArgs) Handles tKarute.LostFocus
        If KI Is Nothing = True Then
            tKarute.Text = ""
        ElseIf gr.GetPatientNo(KI.KaruteNo) <> gr.GetPatientNo(tKarute.Text) Then
            tKarute.Text = gr.GetPatientNo(KI.KaruteNo)
        End If
    End Sub

    Private Sub CmdRefresh_Click(sender As Object, e As RoutedEventArgs) Handles CmdRefresh.Click
        SetPicture()
    End Sub

End Class
