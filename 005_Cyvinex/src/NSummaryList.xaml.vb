' Builds and drives a year-grouped summary of a patient's images as WPF radio buttons in MainList.
' Assigning SumItems calls MakeList, which sorts the groups newest first, adds a header border at
' each change of year, fills up to three thumbnails per group and wires the click handlers. A
' click toggles the group's selection and mirrors it into the owning NImageList's SelectedItems. A
' double-click either starts a helper program for clinical records or switches the window to the
' image list for that date. The category flag properties rerun VisibleChange, which hides groups
' by image type and hides year headers that have no visible group left.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports Leadtools
Imports Leadtools.Codecs


Public Class NSummaryList

    Public gr As GlobalRegistry
    ''' <summary>
    ''' Its Tag is set to "0" when a double-click narrows the image list to one date.
    ''' </summary>
    Public CmdDateAll As System.Windows.Controls.Button

    Public Codec As New RasterCodecs
    Public BS As BaseSettingInfo
    Public KI As KanjyaItem
    Public Property IsDisplayed As Boolean = False
    Private _KNo As String
    ''' <summary>
    ''' Passed after /c on the command line of each helper program started by a double-click.
    ''' </summary>
    Public Property KNo As String
        Get
            Return _KNo
        End Get
        Set(value As String)
            _KNo = value
        End Set
    End Property

    Private _tDate As System.Windows.Controls.TextBox
    ''' <summary>
    ''' Date box outside this control. A double-click that opens the image list writes the chosen
    ''' date into it and resets its colours, so it must be set before that happens.
    ''' </summary>
    Public Property tDate As System.Windows.Controls.TextBox
        Get
            Return _tDate
        End Get
        Set(value As System.Windows.Controls.TextBox)
            _tDate = value
        End Set
    End Property
    Private _IL As NImageList
    ''' <summary>
    ''' Image list view that a non-clinical double-click shows, narrowed to the clicked date.
    ''' </summary>
    Public Property IL As NImageList
        Get
            Return _IL
        End Get
        Set(value As NImageList)
            _IL = value
        End Set
    End Property
    Private _Owner As MainWindow
    ''' <summary>
    ''' Main window whose toggle icons and SwitchSummaryDisp are driven when switching to the image
    ''' list.
    ''' </summary>
    Public Property Owner As MainWindow
        Get
            Return _Owner
        End Get
        Set(value As MainWindow)
            _Owner = value
        End Set
    End Property

    ''' <summary>
    ''' Pairs a year, held as text, with the header border MakeList drew for it, so VisibleChange
    ''' can hide the header when every group in that year is filtered out.
    ''' </summary>
    Class YearHeaderListItem
        Public Property Year As String
        Public Property bd As Border
    End Class

    ''' <summary>
    ''' Filled by MakeList in the order the headers are drawn, and read by VisibleChange.
    ''' </summary>
    Private YearHeaderList As New List(Of YearHeaderListItem)


    ''' <summary>
    ''' Rebuilds MainList from the given groups. Each group is keyed by its first image, so every
    ''' group needs at least one ImageListItem or the indexing throws. Sorting by date descending,
    ''' then ExeID and ImageType ascending, keeps all groups of one year adjacent, so one header per
    ''' year is enough.
    ''' </summary>
    Sub MakeList(ByVal sumLst As List(Of SummaryListItem))

        Dim q As List(Of SummaryListItem) = sumLst.OrderByDescending(Function(item) item.ImageListItem(0).ImageInfo.ImageDate).ThenBy(Function(item) item.ImageListItem(0).ImageInfo.ExeID).ThenBy(Function(item) item.ImageListItem(0).ImageInfo.ImageType).ToList
        If q Is Nothing Then Return

        MainList.Children.Clear()

        ' Holds the year of the previous group, and a header is emitted whenever the current
        ' group's year differs. Example: dates 2021/05/10, 2021/01/03 and 2020/12/24 give a 2021
        ' header before the first, none before the second, and a 2020 header before the third.
        Dim yy As String = String.Empty

        For Each v As SummaryListItem In q
            If yy <> v.ImageListItem(0).ImageInfo.ImageDate.Year.ToString Then
                Dim yHeaderGrid = New Grid
                Dim yHeaderBorder = New Border
                yHeaderGrid.Children.Add(yHeaderBorder)
                yHeaderBorder.Height = 34
                yHeaderBorder.Width = 322
                yHeaderBorder.Background = New SolidColorBrush(CType(System.Windows.Media.ColorConverter.ConvertFromString("#8DB7E4"), System.Windows.Media.Color))
                yHeaderBorder.Margin = New System.Windows.Thickness(0, 2, 10, 0)

                Dim yHeaderTextBlock = New TextBlock
                yHeaderTextBlock.Text = v.ImageListItem(0).ImageInfo.ImageDate.Year.ToString & "年"
                yHeaderTextBlock.FontSize = 14
                yHeaderTextBlock.FontWeight = FontWeights.SemiBold

                ' Records the border rather than the grid, because VisibleChange toggles the
                ' border's visibility.
                Dim yhi As New YearHeaderListItem
                yhi.Year = v.ImageListItem(0).ImageInfo.ImageDate.Year.ToString
                yhi.bd = yHeaderBorder
                Me.YearHeaderList.Add(yhi)

                yHeaderTextBlock.Foreground = New SolidColorBrush(CType(System.Windows.Media.ColorConverter.ConvertFromString("#FFF"), System.Windows.Media.Color))
                yHeaderTextBlock.VerticalAlignment = VerticalAlignment.Center
                yHeaderTextBlock.Margin = New System.Windows.Thickness(8, 0, 0, 0)
                yHeaderBorder.Child = yHeaderTextBlock

                MainList.Children.Add(yHeaderGrid)
            End If
            yy = v.ImageListItem(0).ImageInfo.ImageDate.Year

            ' Starts True because GetSumKbnName only ever clears it, for kinds shown without
            ' thumbnails. The title is built from that same call.
            Dim IsNeedThum As Boolean = True
            v.title = v.ImageListItem(0).ImageInfo.ImageDate.ToString("yyyy/MM/dd") & Space(1) & GetSumKbnName(v.ImageListItem(0).ImageInfo.ImageType, v.ImageListItem(0).ImageInfo.ExeID, IsNeedThum)
            Dim tiL As New List(Of BitmapImage)
            If IsNeedThum Then
                ' For each image, take the cached small thumbnail, else the big one, else read
                ' from the file. Images with none of these are skipped.
                For Each t As NImageList.ImageListItem In v.ImageListItem
                    If tiL.Count > 3 Then Exit For
                    If t.SmallThumbnailImage IsNot Nothing Then
                        tiL.Add(t.SmallThumbnailImage)
                    ElseIf t.BigThumbnailImage IsNot Nothing Then
                        tiL.Add(t.BigThumbnailImage)
                    ElseIf Not String.IsNullOrEmpty(t.FileName) Then
                        ' Creates the 500-size thumbnail file when it is missing, as a side effect
                        ' of listing. The image shown here is read separately below.
                        If Not Cyvinex.NFil.FileExt(Cyvinex.MakeThumbnail.GetThumFileName500(t.FileName)) Then
                            Cyvinex.MakeThumbnail.GetThumImage500(t.FileName, Cyvinex.MakeThumbnail.GetThumFileName500(t.FileName))
                        End If
                        Dim bt As BitmapImage = Cyvinex.Functions.ReadThumbnailFromExifByImage(t.FileName)
                        ' When the file has no embedded Exif thumbnail, the file itself is decoded
                        ' at size 120.
                        If bt Is Nothing Then
                            bt = New System.Windows.Media.Imaging.BitmapImage
                            Cyvinex.Functions.ReadThumBitmapImageFromStream(bt, t.FileName, 120)
                        End If
                        tiL.Add(bt)
                    End If
                Next
            End If
            ' Copies at most three collected images into the thumImg slots in order. With fewer
            ' images, the later slots keep whatever they held.
            For i = 0 To tiL.Count - 1
                Select Case i
                    Case 0 : v.thumImg1 = tiL(i)
                    Case 1 : v.thumImg2 = tiL(i)
                    Case 2
                        v.thumImg3 = tiL(i)
                        Exit For
                End Select
            Next

            ' One radio button per group. The template comes from resources, and DataContext
            ' carries the SummaryListItem so both handlers can recover it from the sender.
            Dim rb = New RadioButton
            rb.FocusVisualStyle = Nothing ' 5/21 既定のRadioButtonスタイル（点線を抑止する目的）
            rb.Template = Me.FindResource("RadioButton")
            AddHandler rb.MouseDoubleClick, AddressOf rbLst_DoubleClick
            AddHandler rb.Click, AddressOf rbLst_Click

            rb.DataContext = v
            rb.Margin = New System.Windows.Thickness(0, 2, 10, 0)
            ' Back-reference used by the click handlers to set IsChecked and by VisibleChange to
            ' hide the button.
            v.rb = rb
            MainList.Children.Add(rb)

        Next

    End Sub


    ''' <summary>
    ''' Maps an image type, and for clinical records the ExeID, to the label used in the title.
    ''' IsNeedThum is only ever set to False: for quotations, EuroPerio, other clinical records,
    ''' PDF-type records whose ExeID is not PDF, and unknown types. The caller must therefore pass
    ''' True in. Example: Clinical with Quotation returns its label and clears the flag, so MakeList
    ''' shows no thumbnails for it.
    ''' </summary>
    Public Function GetSumKbnName(ByVal imageType As ImageTypeEnum, ByVal exeId As ExeIDEnum, Optional ByRef IsNeedThum As Boolean = True) As String
        Select Case imageType
            Case ImageTypeEnum.Cephalo : Return "セファロ"
            Case ImageTypeEnum.Clinical
                Select Case exeId
                    Case ExeIDEnum.Plaque : Return "プラーク"
                    Case ExeIDEnum.Pocket : Return "ポケット"
                    Case ExeIDEnum.Quotation
                        IsNeedThum = False
                        Return "見積書"
                    Case ExeIDEnum.KokuJyoho : Return "口腔内情報"
                    Case ExeIDEnum.RC : Return "リスク管理"
                    Case ExeIDEnum.Diagnodent : Return "ダイアグノデント"
                    Case ExeIDEnum.EuroPerio
                        IsNeedThum = False
                        Return "ユーロペリオ"
                    Case Else
                        IsNeedThum = False
                        Return "その他"
                End Select
            Case ImageTypeEnum.CT : Return "CT"
            Case ImageTypeEnum.Dental : Return "デンタル"
            Case ImageTypeEnum.FMS : Return "組レントゲン"
            Case ImageTypeEnum.IntraOral : Return "口腔内写真"
            Case ImageTypeEnum.PDF
                If exeId = ExeIDEnum.PDF Then
                    Return "PDF"
                Else
                    IsNeedThum = False
                    Return "その他"
                End If
            Case ImageTypeEnum.Panorama : Return "パノラマ"
            Case ImageTypeEnum.SetPicture : Return "組写真"
            Case ImageTypeEnum.Video : Return "動画"
            Case Else
                IsNeedThum = False
                Return "その他"
        End Select
    End Function

    ''' <summary>
    ''' Opens a group. Clinical records with one of the listed ExeIDs launch a helper executable
    ''' from the running program's directory, and everything else switches to the image list for
    ''' that day. Ends by setting isDblClick so that the Click following the double-click clears the
    ''' selection instead of toggling it.
    ''' </summary>
    Private Sub rbLst_DoubleClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim rb As RadioButton = CType(sender, RadioButton)
        Dim v As SummaryListItem = CType(rb.DataContext, SummaryListItem)

        Dim exePath As String

        ' 実行モジュールのパス
        exePath = System.IO.Path.GetDirectoryName( _
                    System.Diagnostics.Process.GetCurrentProcess().MainModule.FileName)

        ' Assigning SelectedItem may already select the first image. The next two lines make
        ' OwnerIL hold exactly that image whatever the type.
        Me.SelectedItem = v
        v.OwnerIL.SelectedItems.Clear()
        v.OwnerIL.SelectedItems.Add(Me.SelectedItem.ImageListItem(0))

        Dim vd As NImageList.ImageListItem = v.ImageListItem(0)
        Dim imgDate As String = vd.ImageInfo.ImageDate.ToString("yyyy/MM/dd")
        If vd.ImageInfo.ImageType = ImageTypeEnum.Clinical And vd.ImageInfo.ExeID = ExeIDEnum.Plaque Then
            ' Arguments are "/p /c", the KNo, then "/d" and the date as yyyy/MM/dd. For example,
            ' KNo 123 gives /p /c 123 /d 2021/05/10.
            System.Diagnostics.Process.Start(NFil.GetFullPath(exePath, "Plaque.exe"), "/p /c " & KNo & " /d " & imgDate)
        ElseIf vd.ImageInfo.ImageType = ImageTypeEnum.Clinical And vd.ImageInfo.ExeID = ExeIDEnum.Pocket Then
            System.Diagnostics.Process.Start(NFil.GetFullPath(exePath, "Pocket.exe"), "/p /c " & KNo & " /d " & imgDate)
        ElseIf vd.ImageInfo.ImageType = ImageTypeEnum.Clinical And vd.ImageInfo.ExeID = ExeIDEnum.Quotation Then
            System.Diagnostics.Process.Start(NFil.GetFullPath(exePath, "Quotation.exe"), "/p /c " & KNo & " /d " & imgDate)
        ElseIf vd.ImageInfo.ImageType = ImageTypeEnum.Clinical And vd.ImageInfo.ExeID = ExeIDEnum.KokuJyoho Then
            System.Diagnostics.Process.Start(NFil.GetFullPath(exePath, "KokuJyoho.exe"), "/p /c " & KNo & " /d " & imgDate)
        ElseIf vd.ImageInfo.ImageType = ImageTypeEnum.Clinical And vd.ImageInfo.ExeID = ExeIDEnum.RC Then
            System.Diagnostics.Process.Start(NFil.GetFullPath(exePath, "RC.exe"), "/p /c " & KNo & " /d " & imgDate)
        ElseIf vd.ImageInfo.ImageType = ImageTypeEnum.Clinical And vd.ImageInfo.ExeID = ExeIDEnum.Diagnodent Then
            System.Diagnostics.Process.Start(NFil.GetFullPath(exePath, "Diagnodent.exe"), "/p /c " & KNo & " /d " & imgDate)
        ElseIf vd.ImageInfo.ImageType = ImageTypeEnum.Clinical And vd.ImageInfo.ExeID = ExeIDEnum.EuroPerio Then
            System.Diagnostics.Process.Start(NFil.GetFullPath(exePath, "EuroPerio.exe"), "/p /c " & KNo & " /d " & imgDate)
        Else
            ' Switches to the image list narrowed to this date: Tag "0" and DateAll False mark a
            ' single-day view, and the date box shows the chosen day.
            Me.CmdDateAll.Tag = "0"
            Me.tDate.Background = New SolidColorBrush(CType(System.Windows.Media.ColorConverter.ConvertFromString("#FFF"), System.Windows.Media.Color))
            Me.tDate.Foreground = New SolidColorBrush(CType(System.Windows.Media.ColorConverter.ConvertFromString("#333"), System.Windows.Media.Color))
            ' The summary buttons are removed here, so the list must be rebuilt through SumItems
            ' before it can be shown again.
            MainList.Children.Clear()
            Me.tDate.Text = vd.ImageInfo.ImageDate.ToString("yyyy/MM/dd")

            Me.IL.DateAll = False
            Me.IL.Hyojibi = vd.ImageInfo.ImageDate
            Me.IL.Visibility = Visibility.Visible
            Me.SelectedItem = Nothing
            Me.Visibility = Visibility.Hidden
            Me.IL.Visibility = Visibility.Visible

            ' Swaps the owner's toolbar icons so the image list shows as on and the summary as
            ' off, then lets the owner update its display.
            Me.Owner.ImgShowImageList.Source = Me.FindResource("ResThumbOn")
            Me.Owner.ImgShowSummaryList.Source = Me.FindResource("ResSummaryOff")
            Me.Owner.SwitchSummaryDisp(False, False)
        End If

        vd = Nothing
        isDblClick = True
    End Sub


    Private NotAction As Boolean = False
    ''' <summary>
    ''' Set by the double-click handler and consumed by the next Click, which then clears instead of
    ''' selecting.
    ''' </summary>
    Private isDblClick As Boolean = False
    ''' <summary>
    ''' Toggles a group. After a double-click, or when the group is already selected, it clears the
    ''' selection and unchecks. Otherwise it selects the group and puts all of its images into
    ''' OwnerIL.SelectedItems. Example: an IntraOral group with three images ends with all three
    ''' selected, because its SelectedItem setter leaves OwnerIL alone.
    ''' </summary>
    Private Sub rbLst_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim rb As RadioButton = CType(sender, RadioButton)
        Dim v As SummaryListItem = CType(rb.DataContext, SummaryListItem)

        If isDblClick Then
            Me.SelectedItem = Nothing
            v.OwnerIL.SelectedItems.Clear()
            v.rb.IsChecked = False
            isDblClick = False

        ElseIf Me.SelectedItem IsNot Nothing AndAlso Me.SelectedItem Is v Then
            Me.SelectedItem = Nothing
            v.OwnerIL.SelectedItems.Clear()
            v.rb.IsChecked = False
        Else
            Me.SelectedItem = v
            v.OwnerIL.SelectedItems.Clear()
            For Each t As NImageList.ImageListItem In Me.SelectedItem.ImageListItem
                v.OwnerIL.SelectedItems.Add(t)
            Next
            v.rb.IsChecked = True
        End If
    End Sub

    ''' <summary>
    ''' Applies the category flags to every group in SumItems, then shows a year header only if at
    ''' least one group of that year is still visible. Hidden is used, not Collapsed, so hidden
    ''' entries still take up their space in the panel.
    ''' </summary>
    Public Sub VisibleChange()
        For Each v As SummaryListItem In Me.SumItems
            VisibleChangeSolo(v)
        Next
        For Each v2 As YearHeaderListItem In Me.YearHeaderList
            ' Compares the year as text because YearHeaderListItem stores it as a string.
            Dim v = Me.SumItems.Where(Function(item) item.ImageListItem(0).ImageInfo.ImageDate.Year.ToString = v2.Year And item.rb.Visibility = Visibility.Visible).FirstOrDefault
            If v Is Nothing Then
                v2.bd.Visibility = Visibility.Hidden
            Else
                v2.bd.Visibility = Visibility.Visible
            End If
        Next
    End Sub
    ''' <summary>
    ''' Chooses visibility from the first image's type and the matching flag. A hidden button is
    ''' also unchecked so that no invisible group stays checked.
    ''' </summary>
    Private Sub VisibleChangeSolo(ByVal i As SummaryListItem)
        Dim IsVisible = True
        Select Case i.ImageListItem(0).ImageInfo.ImageType
            Case ImageTypeEnum.Panorama : If Not _PanoVisible Then IsVisible = False
            Case ImageTypeEnum.Cephalo : If Not _PanoVisible Then IsVisible = False
            Case ImageTypeEnum.CT : If Not _CTVisible Then IsVisible = False
            Case ImageTypeEnum.Dental : If Not _DentalVisible Then IsVisible = False
            Case ImageTypeEnum.IntraOral : If Not _IntraOralVisible Then IsVisible = False
            Case ImageTypeEnum.Clinical : If Not _ClinicalVisible Then IsVisible = False
            Case ImageTypeEnum.SetPicture : If Not _SetPictureVisible Then IsVisible = False
            Case ImageTypeEnum.PDF : If Not _EtcVisible Then IsVisible = False
            Case ImageTypeEnum.FMS : If Not _EtcVisible Then IsVisible = False
            Case ImageTypeEnum.Video : If Not _VideoVisible Then IsVisible = False
            Case Else : If Not _EtcVisible Then IsVisible = False
        End Select
        If IsVisible Then
            i.rb.Visibility = Visibility.Visible
        Else
            i.rb.Visibility = Visibility.Hidden
            If i.rb.IsChecked = True Then i.rb.IsChecked = False
        End If
    End Sub

    ''' <summary>
    ''' One summary row: the images it stands for, the NImageList that owns their selection, and the
    ''' title, thumbnails and button that MakeList fills in.
    ''' </summary>
    Public Class SummaryListItem

        Public Property OwnerIL As NImageList

        Private _Selected As Boolean = False
        Public Property ImageListItem As New List(Of NImageList.ImageListItem)


        Public Property title As String
        Public Property thumImg1 As BitmapImage
        Public Property thumImg2 As BitmapImage
        Public Property thumImg3 As BitmapImage
        Public Property rb As RadioButton
    End Class


    Private _SelectedItem As SummaryListItem
    ''' <summary>
    ''' Setting a group also selects its first image in OwnerIL, unless it is an IntraOral group
    ''' with more than one image, where the click handler selects them all instead. Setting Nothing
    ''' only clears the field and leaves OwnerIL untouched.
    ''' </summary>
    Public Property SelectedItem As SummaryListItem
        Get
            Return _SelectedItem
        End Get
        Set(value As SummaryListItem)
            _SelectedItem = value

            If value IsNot Nothing Then
                If (value.ImageListItem(0).ImageInfo.ImageType = ImageTypeEnum.IntraOral And value.ImageListItem.Count = 1) Or value.ImageListItem(0).ImageInfo.ImageType <> ImageTypeEnum.IntraOral Then
                    value.OwnerIL.SelectedItems.Clear()
                    value.OwnerIL.SelectedItems.Add(value.ImageListItem(0))
                End If
            End If

        End Set
    End Property

    Private _SumItems As New List(Of SummaryListItem)
    ''' <summary>
    ''' Assigning rebuilds the list, and Nothing empties MainList. VisibleChange iterates this list,
    ''' so it must not be Nothing when a flag is changed.
    ''' </summary>
    Public Property SumItems As List(Of SummaryListItem)
        Get
            Return _SumItems
        End Get
        Set(value As List(Of SummaryListItem))
            _SumItems = value
            If value Is Nothing Then
                MainList.Children.Clear()
                Return
            End If
            MakeList(value)
        End Set
    End Property
    ''' <summary>
    ''' Category filters, all visible at start. Each public setter below stores its flag and reruns
    ''' VisibleChange over every group.
    ''' </summary>
    Private _PanoVisible As Boolean = True
    Private _IntraOralVisible As Boolean = True
    Private _CTVisible As Boolean = True
    Private _CephaloVisible As Boolean = True
    Private _DentalVisible As Boolean = True
    Private _ClinicalVisible As Boolean = True
    Private _VideoVisible As Boolean = True
    Private _EtcVisible As Boolean = True
    Private _SetPictureVisible As Boolean = True
    Public Property PanoVisible As Boolean
        Get
            Return _PanoVisible
        End Get
        Set(value As Boolean)
            _PanoVisible = value
            VisibleChange()
        End Set
    End Property
    Public Property IntraOralVisible As Boolean
        Get
            Return _IntraOralVisible
        End Get
        Set(value As Boolean)
            _IntraOralVisible = value
            VisibleChange()
        End Set
    End Property
    Public Property CTVisible As Boolean
        Get
            Return _CTVisible
        End Get
        Set(value As Boolean)
            _CTVisible = value
            VisibleChange()
        End Set
    End Property
    Public Property CephaloVisible As Boolean
        Get
            Return _CephaloVisible
        End Get
        Set(value As Boolean)
            _CephaloVisible = value
            VisibleChange()
        End Set
    End Property
    Public Property DentalVisible As Boolean
        Get
            Return _DentalVisible
        End Get
        Set(value As Boolean)
            _DentalVisible = value
            VisibleChange()
        End Set
    End Property
    Public Property ClinicalVisible As Boolean
        Get
            Return _ClinicalVisible
        End Get
        Set(value As Boolean)
            _ClinicalVisible = value
            VisibleChange()
        End Set
    End Property
    Public Property VideoVisible As Boolean
        Get
            Return _VideoVisible
        End Get
        Set(value As Boolean)
            _VideoVisible = value
            VisibleChange()
        End Set
    End Property
    ''' <summary>
    ''' Covers PDF, FMS and any type without a flag of its own.
    ''' </summary>
    Public Property EtcVisible As Boolean
        Get
            Return _EtcVisible
        End Get
        Set(value As Boolean)
            _EtcVisible = value
            VisibleChange()
        End Set
    End Property
    Public Property SetPictureVisible As Boolean
        Get
            Return _SetPictureVisible
        End Get
        Set(value As Boolean)
            _SetPictureVisible = value
            VisibleChange()
        End Set
    End Property

End Class
