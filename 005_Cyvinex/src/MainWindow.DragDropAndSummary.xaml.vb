' Handles dropping list thumbnails into Image slots, clearing them by right-click, switching the
' window between the image list IL and the summary list SL, keeping the two lists' image-type
' filters in step, and reading command-line switches. In summary mode, SwitchSummaryDisp first
' calls SetSummaryListData to group IL.Items and wire references into SL, then has SL build its
' list and copies IL's visibility flags. The filter buttons then toggle the matching flag on both
' lists at once, so they stay matched after that copy.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Windows.Threading
Imports System.Resources

Partial Public Class MainWindow
    Inherits System.Windows.Window



#Region "Drag and Drop"
    ''' <summary>
    ''' Reports Copy only when the drag carries data in the "ImageItem" or "ImageItem2" format, and
    ''' None for anything else, so other drags show as not droppable here.
    ''' </summary>
    Private Sub Image_DragEnter(sender As Object, e As DragEventArgs)
        ' 画像リストの項目が渡されない時はイベントを中止する
        If Not (e.Data.GetDataPresent("ImageItem") Or e.Data.GetDataPresent("ImageItem2")) Then
            e.Effects = DragDropEffects.None
        Else
            e.Effects = DragDropEffects.Copy
        End If
    End Sub

    ''' <summary>
    ''' The sender is either an Image or a Border whose Child is the Image. In both cases the
    ''' dragged data is a Button whose Tag holds the list item.
    ''' </summary>
    Private Sub Image_Drop(sender As Object, e As DragEventArgs)
        Dim b As Image ' 表示するImage
        If TypeOf (sender) Is Image Then
            ' Imageへのドロップの時
            b = DirectCast(sender, Image)
        Else
            ' Borderへのドロップの時（通常はこちら）
            b = DirectCast(DirectCast(sender, Border).Child, Image)
        End If
        ' "ImageItem" is checked first, so if both formats are present the item from IL wins and
        ' FIL is left untouched.
        If e.Data.GetDataPresent("ImageItem") Then
            Dim Bt As Button = DirectCast(e.Data.GetData("ImageItem"), Button)
            Dim item As NImageList.ImageListItem
            item = DirectCast(Bt.Tag, NImageList.ImageListItem)
            ' Clone gives the slot its own copy of the thumbnail's source rather than sharing it
            ' with the list.
            b.Source = item.Image.Source.Clone

            ' Tag keeps the dropped list item with the slot; Image_MouseDown clears it together
            ' with Source.
            b.Tag = item
            ' Only the list the item came from has its selection cleared.
            IL.SelectedAll(False)

        ElseIf e.Data.GetDataPresent("ImageItem2") Then
            Dim Bt As Button = DirectCast(e.Data.GetData("ImageItem2"), Button)
            Dim item As NImageList2.ImageListItem
            item = DirectCast(Bt.Tag, NImageList2.ImageListItem)
            b.Source = item.Image.Source.Clone

            b.Tag = item

            FIL.SelectedAll(False)
        End If

    End Sub
    ' 画像を削除する
    Private Sub Image_MouseDown(sender As Object, e As MouseButtonEventArgs)
        ' A right-button press empties the slot by clearing both Source and Tag; left and middle
        ' presses change nothing.
        If (e.RightButton = MouseButtonState.Pressed) Then
            Dim b As Image = DirectCast(sender, Image)
            b.Source = Nothing
            b.Tag = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Queues ExitFrames at Background priority and then pushes a nested frame. PushFrame returns
    ''' only once the dispatcher reaches that Background work, so queued work of higher priority
    ''' runs first. Any exception is swallowed.
    ''' </summary>
    Private Sub DoEvents()
        Try
            Dim frame As DispatcherFrame = New DispatcherFrame()
            Dispatcher.CurrentDispatcher.BeginInvoke(DispatcherPriority.Background, New DispatcherOperationCallback(AddressOf ExitFrames), frame)
            Dispatcher.PushFrame(frame)
        Catch ex As Exception
        End Try

    End Sub
    Private Function ExitFrames(f As Object) As Object
        ' Setting Continue to False ends the nested loop that DoEvents started with PushFrame.
        CType(f, DispatcherFrame).Continue = False
        Return Nothing
    End Function

    Private Sub CmdShowSummaryList_Click(sender As Object, e As RoutedEventArgs) Handles CmdShowSummaryList.Click
        SwitchSummaryDisp(True)
    End Sub

    Private Sub CmdShowImageList_Click(sender As Object, e As RoutedEventArgs) Handles CmdShowImageList.Click
        SwitchSummaryDisp(False)
    End Sub

    ''' <summary>
    ''' Returns at once when KI is Nothing. This also keeps SetSummaryListData from reading
    ''' KI.KaruteNo while it is unset.
    ''' </summary>
    Sub SwitchSummaryDisp(isSummaryMode As Boolean, Optional isResetKarute As Boolean = False)
        If KI Is Nothing Then Return
        SetWindowLayout(False, True, False, False, False, False, False, True, True)
        If isSummaryMode Then
            ImgShowImageList.Source = DirectCast(FindResource("ResThumbOff"), ImageSource)
            ImgShowSummaryList.Source = DirectCast(FindResource("ResSummaryOn"), ImageSource)
            IL.SelectedAll(False)
            bToolbar.Visibility = Windows.Visibility.Hidden
            ' When the date-all button is off (Tag "0"), entering summary mode turns it on. It
            ' sets the Tag to "1" and IL.DateAll to True, and paints tDate's text and background
            ' the same colour so the text blends in.
            If CmdDateAll.Tag = "0" Then
                CmdDateAll.Tag = "1"
                IL.DateAll = True
                tDate.Background = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#CCC"), Color))
                tDate.Foreground = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#CCC"), Color))

            End If

            IL.Visibility = Windows.Visibility.Collapsed
            SL.Visibility = Windows.Visibility.Visible

            ' Must run before MakeList, because it is what fills SL.SumItems.
            SetSummaryListData()
            SL.MakeList(SL.SumItems)
            SetVisibleImageType()
        Else
            bToolbar.Visibility = Windows.Visibility.Visible
            ImgShowImageList.Source = DirectCast(FindResource("ResThumbOn"), ImageSource)
            ImgShowSummaryList.Source = DirectCast(FindResource("ResSummaryOff"), ImageSource)
            SL.SelectedItem = Nothing
            IL.SelectedItems.Clear()
            SL.Visibility = Windows.Visibility.Collapsed
            IL.Visibility = Windows.Visibility.Visible
        End If
    End Sub

    ''' <summary>
    ''' Sorts IL.Items by date, then image type, then ExeID, and walks them in that order. A new
    ''' SummaryListItem starts whenever the date or the GetSumKbnName result differs from the
    ''' previous item. For example, items on D1 named A, A, B and one on D2 named A give three
    ''' groups: D1/A with two items, D1/B, and D2/A. Within one date, two types that give the same
    ''' name but are sorted around another name end up in separate groups.
    ''' </summary>
    Public Sub SetSummaryListData()
        Dim l As New NSummaryList()
        Dim item As NSummaryList.SummaryListItem
        Dim alSumItems As New List(Of NSummaryList.SummaryListItem)
        item = New NSummaryList.SummaryListItem()

        ' Starting from DateTime.MinValue and an empty name, the first item opens a new group
        ' unless it has exactly that date and an empty name.
        Dim LastImageDate As DateTime = DateTime.MinValue
        Dim LastSumKbnName As String = String.Empty
        Dim SumKbnName As String
        Dim alist = (From p In IL.Items
              Order By p.ImageInfo.ImageDate,
                       p.ImageInfo.ImageType,
                       p.ImageInfo.ExeID).ToList

        If alist IsNot Nothing Then
            For Each idata In alist
                SumKbnName = l.GetSumKbnName(idata.ImageInfo.ImageType, idata.ImageInfo.ExeID, True)
                If LastImageDate <> idata.ImageInfo.ImageDate Or LastSumKbnName <> SumKbnName Then
                    LastImageDate = idata.ImageInfo.ImageDate
                    LastSumKbnName = SumKbnName
                    item = New NSummaryList.SummaryListItem()
                    item.OwnerIL = IL
                    alSumItems.Add(item)
                End If
                item.ImageListItem.Add(idata)
            Next
            ' With no items, SL.SumItems becomes an empty list.
            SL.SumItems = alSumItems
        End If
        SL.Owner = Me
        SL.IsDisplayed = True
        SL.tDate = tDate '初時にtDateが設定されていない
        SL.gr = gr
        SL.BS = Me.BS
        SL.KI = KI
        SL.IL = IL '初時にILが設定されていない
        ' Needs KI to be set, which SwitchSummaryDisp checks before calling here.
        SL.KNo = gr.GetPatientNo(KI.KaruteNo)
        SL.CmdDateAll = CmdDateAll
        ' The summary list scrolls only horizontally, and touch panning favours the horizontal
        ' direction.
        SL.Scl.VerticalScrollBarVisibility = ScrollBarVisibility.Disabled
        SL.Scl.HorizontalScrollBarVisibility = ScrollBarVisibility.Auto
        SL.Scl.PanningMode = PanningMode.HorizontalFirst
    End Sub

    ''' <summary>
    ''' Copies all eight image-type flags from IL to SL so that later toggles in PicVisible_Click
    ''' flip both from the same state.
    ''' </summary>
    Private Sub SetVisibleImageType()
        SL.PanoVisible = IL.PanoVisible
        SL.CTVisible = IL.CTVisible
        SL.DentalVisible = IL.DentalVisible
        SL.IntraOralVisible = IL.IntraOralVisible
        SL.SetPictureVisible = IL.SetPictureVisible
        SL.VideoVisible = IL.VideoVisible
        SL.ClinicalVisible = IL.ClinicalVisible
        SL.EtcVisible = IL.EtcVisible
    End Sub
#End Region

    ''' <summary>
    ''' Each button flips the same flag on IL and on SL, then SetOptVisible refreshes the buttons.
    ''' The two stay equal only if they matched before the click.
    ''' </summary>
    Private Sub PicVisible_Click(sender As Object, e As System.Windows.RoutedEventArgs) _
        Handles CmdOptPano.Click, CmdOptCT.Click, CmdOptDental.Click, CmdOptOral.Click, CmdOptSetPicture.Click, CmdOptVideo.Click, CmdOptClinical.Click, CmdOptEtc.Click
        Dim CmdOpt As Button
        CmdOpt = DirectCast(sender, Button)
        Select Case CmdOpt.Name
            Case "CmdOptPano"
                IL.PanoVisible = Not IL.PanoVisible
                SL.PanoVisible = Not SL.PanoVisible
            Case "CmdOptCT"
                IL.CTVisible = Not IL.CTVisible
                SL.CTVisible = Not SL.CTVisible
            Case "CmdOptDental"
                IL.DentalVisible = Not IL.DentalVisible
                SL.DentalVisible = Not SL.DentalVisible
            Case "CmdOptOral"
                IL.IntraOralVisible = Not IL.IntraOralVisible
                SL.IntraOralVisible = Not SL.IntraOralVisible
            Case "CmdOptClinical"
                IL.ClinicalVisible = Not IL.ClinicalVisible
                SL.ClinicalVisible = Not SL.ClinicalVisible
            Case "CmdOptVideo"
                IL.VideoVisible = Not IL.VideoVisible
                SL.VideoVisible = Not SL.VideoVisible
            Case "CmdOptEtc"
                IL.EtcVisible = Not IL.EtcVisible
                SL.EtcVisible = Not SL.EtcVisible
            Case "CmdOptSetPicture"
                IL.SetPictureVisible = Not IL.SetPictureVisible
                SL.SetPictureVisible = Not SL.SetPictureVisible
        End Select
        SetOptVisible()
    End Sub


    ''' <summary>
    ''' Starts at index 1, so CmdArgs(0) is never read as a switch. A switch is "/" or "-" followed
    ''' by a letter, checked case-insensitively. Switches that take a value read the next argument
    ''' only if one exists. That value is also visited later in the loop, but it is ignored unless
    ''' it starts with "/" or "-".
    ''' </summary>
    Public Sub SetSwitch(CmdArgs() As String)
        Dim DoPat As String = ""
        If CmdArgs.Length > 1 Then
            For n = 1 To CmdArgs.Length - 1

                If Mid(CmdArgs(n), 1, 1) = "/" Then
                    Dim cmd As String = StrConv(Mid(CmdArgs(n), 2, 1), VbStrConv.Lowercase)
                    Select Case cmd
                        Case "c"
                            If n < CmdArgs.Length - 1 Then
                                Dim patient As KanjyaItem
                                ' CStr(CLng()) rewrites the value as plain digits, e.g. "00123"
                                ' becomes "123", before GetPatientNo sees it. Text that is not
                                ' numeric throws here.
                                patient = gr.GetKanjya(gr.GetPatientNo(CStr(CLng(CmdArgs(n + 1)))), False)
                                If patient IsNot Nothing Then SetPatient(patient, True)
                            End If
                        Case "r"
                            ''表示されているカルテで再開
                            If KI IsNot Nothing Then SetPatient(KI, True)
                        Case "k"
                            ' The patient that the closing program worked on, shown if another is.
                            If n < CmdArgs.Length - 1 AndAlso (KI Is Nothing OrElse gr.GetPatientNo(KI.KaruteNo) <> gr.GetPatientNo(CmdArgs(n + 1))) Then
                                Dim patient As KanjyaItem = gr.GetKanjya(CmdArgs(n + 1), False)
                                If patient.KanjyaMei <> "" Then SetPatient(patient, True)
                            End If
                        Case "x"
                            ' A record that the closing program saved: its picture joins the list.
                            If n < CmdArgs.Length - 1 Then AddRecord(CmdArgs(n + 1))
                    End Select

                ElseIf Mid(CmdArgs(n), 1, 1) = "-" Then
                    Dim cmd As String = StrConv(Mid(CmdArgs(n), 2, 1), VbStrConv.Lowercase)
                    ' The "-" form accepts only "c", handled the same way as "/c".
                    Select Case cmd
                        Case "c"
                            If n < CmdArgs.Length - 1 Then
                                Dim patient As KanjyaItem
                                patient = gr.GetKanjya(gr.GetPatientNo(CStr(CLng(CmdArgs(n + 1)))), False)
                                If patient IsNot Nothing Then SetPatient(patient, True)
                            End If
                    End Select
                End If
            Next
        End If
    End Sub


End Class
