' Searches stored images across patients and then shows or exports the matches. The user picks a
' patient scope, category and tag toggle buttons built from master XML files, image-type toggles,
' a date range and a note substring. A four-block grid of numbered buttons keeps a three-state
' value for each button in Shishiki. CmdSearch_Click copies these choices into fields and runs
' AddKanjya, CheckKanjyaKbn and SetPicture in parallel, and each of them adds to a shared list
' under SyncLock. Matches are sorted newest first and shown as tiles by PictureAdd, and each
' tile's Grid.Tag carries the PictureItem that zoom and export use later.
Imports BaseSetting
Imports System.IO
Imports System.Threading.Tasks
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Public Class WinSearch
    ''' <summary>
    ''' Selection state per grid button, indexed by block times ten plus the button's number (11–18,
    ''' 21–28, 31–38, 41–48). 0 is unselected, 1 shows the digit, and 2 shows the letter and can
    ''' only be reached for numbers 1 to 5. Indices not used as button tags stay 0.
    ''' </summary>
    Private Shishiki(50) As Integer
    ''' <summary>
    ''' Image-type filters flipped by PicVisible_Click. SetPicture reads them on worker threads
    ''' during the next search, so toggling one does not change results already on screen.
    ''' </summary>
    Private PanoVisible As Boolean = True
    Private CTVisible As Boolean = True
    Private DentalVisible As Boolean = True
    Private IntraOralVisible As Boolean = True
    Private LayoutVisible As Boolean = True
    Private ClinicalVisible As Boolean = True
    Private EtcVisible As Boolean = True

    ''' <summary>
    ''' One search hit: the image's metadata and patient, the JPEG path, a thumbnail set by
    ''' PictureAdd, a full image loaded on first zoom and then cached, and the caption text Meisyo
    ''' built in SetPicture.
    ''' </summary>
    Private Class PictureItem
        Public Property IInfo As ImageInfomation
        Public Property KI As KanjyaItem
        Public Property Filename As String
        Public Property FullImage As BitmapImage
        Public Property ThumImage As BitmapImage
        Public Property Meisyo As String
    End Class
    ''' <summary>
    ''' gr must be set before the window loads, because WinSearch_Loaded and every search use it. UI
    ''' is the shared helper used by the calendar buttons, while CmdKarute_Click builds its own
    ''' helper.
    ''' </summary>
    Public Property gr As GlobalRegistry
    Public Property BS As BaseSettingInfo
    Public Property UI As UIHelper
    Public Property MWindow As MainWindow
    Public Property OwnerKI As KanjyaItem

    Private KI As KanjyaItem
    ''' <summary>
    ''' Every patient whose folder name under the base folder is numeric. It is filled only while
    ''' empty, so it is built on the first all-patient search and reused by later searches in the
    ''' same window.
    ''' </summary>
    Private KanjyaList As New List(Of KanjyaItem)
    ''' <summary>
    ''' Patients to scan in the current search: just KI, the category-filtered subset, or the very
    ''' same list object as KanjyaList when no category is selected.
    ''' </summary>
    Private KanjyaList2 As New List(Of KanjyaItem)
    Private KanjyaKbn As New List(Of String)
    Dim PictureList As New List(Of PictureItem)
    Private FusenList As New List(Of String)
    ''' <summary>
    ''' Codes for selected grid buttons: the Shishiki index for state 1, or the index plus 40 for
    ''' state 2. For example, button 23 in state 2 becomes 63. These are the D indices that
    ''' SetPicture checks.
    ''' </summary>
    Private KShishiki As New List(Of Integer)
    Dim UseShishiki As Boolean
    ''' <summary>
    ''' 1 means any selected code may match, and 2 means the image's marked codes must equal the
    ''' selection exactly. It only matters while UseShishiki is True.
    ''' </summary>
    Dim ShishikiMode As Integer = 0
    ''' <summary>
    ''' Copies of the date and note text boxes, taken before the parallel scan so worker threads
    ''' read plain strings instead of WPF controls, which belong to the window's thread.
    ''' </summary>
    Private Date1 As String
    Private Date2 As String
    Private Biko As String

    Public Sub New()

        ' この呼び出しは、デザイナーで必要です。
        InitializeComponent()
        ' Builds four StackPanels in a two-by-two layout: block 1 top-left, 2 top-right, 3
        ' bottom-right and 4 bottom-left. The top row aligns to its bottom edge and the bottom row
        ' to its top edge, so the blocks meet in the middle.
        For i = 1 To 4
            Dim SP As New StackPanel
            SP.Orientation = Orientation.Horizontal
            If i = 1 Or i = 4 Then
                Grid.SetColumn(SP, 0)
            Else
                Grid.SetColumn(SP, 1)
            End If
            If i = 1 Or i = 2 Then
                Grid.SetRow(SP, 0)
                SP.VerticalAlignment = Windows.VerticalAlignment.Bottom
            Else
                SP.VerticalAlignment = Windows.VerticalAlignment.Top
                Grid.SetRow(SP, 1)
            End If
            Grid1.Children.Add(SP)
            ' Blocks 1 and 4 run 8 down to 1 from left to right via ReverseNo, so number 1 of
            ' every block sits beside the centre line. The tag i*10+number is the Shishiki index;
            ' for example, block 4 at position 1 gives 48.
            For j As Integer = 1 To 8
                Dim B As New Button
                B.FocusVisualStyle = Nothing
                B.Template = Me.FindResource("BuiButtonTemplate")
                Dim TB As New TextBlock
                SetNo(i, ReverseNo(i, j), i * 10 + ReverseNo(i, j), TB)
                TB.HorizontalAlignment = Windows.HorizontalAlignment.Center
                TB.VerticalAlignment = Windows.VerticalAlignment.Center
                TB.TextAlignment = TextAlignment.Center
                TB.Width = 16
                SP.Children.Add(B)
                B.Width = 16
                B.Height = 19
                B.Content = TB
                B.Tag = i * 10 + ReverseNo(i, j)
                AddHandler B.Click, AddressOf Ha_Click
            Next
        Next
    End Sub
    ''' <summary>
    ''' Cycles a button 0 → 1 → 2 → 0 for numbers 1–5 and 0 → 1 → 0 for 6–8, then redraws its label.
    ''' For example, tag 23 shows a large ３, then Ｃ, then a small ３ again.
    ''' </summary>
    Private Sub Ha_Click(sender As Object, e As RoutedEventArgs)
        Dim B As Button = CType(sender, Button)
        Dim TB As TextBlock = CType(B.Content, TextBlock)
        Dim iNo As Integer = CInt(B.Tag)
        If Shishiki(iNo) = 0 Then
            Shishiki(iNo) = 1
        ElseIf iNo Mod 10 < 6 And Shishiki(iNo) = 1 Then
            Shishiki(iNo) = 2
        Else
            Shishiki(iNo) = 0
        End If
        SetNo(iNo \ 10, iNo Mod 10, iNo, TB)
    End Sub
    ''' <summary>
    ''' Each image-type button flips its flag and swaps its picture between the On and Off
    ''' resources. The button's Content must be an Image, or the cast fails.
    ''' </summary>
    Private Sub PicVisible_Click(sender As Object, e As RoutedEventArgs) Handles CmdOptPano.Click, CmdOptCT.Click, CmdOptDental.Click, CmdOptOral.Click, CmdOptSetPicture.Click, CmdOptClinical.Click, CmdOptEtc.Click
        Dim B As Button = CType(sender, Button)
        Select Case B.Name
            Case "CmdOptPano"
                PanoVisible = Not PanoVisible
                If PanoVisible Then
                    CType(B.Content, Image).Source = Me.FindResource("ResPanoOn")
                Else
                    CType(B.Content, Image).Source = Me.FindResource("ResPanoOff")
                End If
            Case "CmdOptCT"
                CTVisible = Not CTVisible
                If CTVisible Then
                    CType(B.Content, Image).Source = Me.FindResource("ResCTOn")
                Else
                    CType(B.Content, Image).Source = Me.FindResource("ResCTOff")
                End If
            Case "CmdOptDental"
                DentalVisible = Not DentalVisible
                If DentalVisible Then
                    CType(B.Content, Image).Source = Me.FindResource("ResDentalOn")
                Else
                    CType(B.Content, Image).Source = Me.FindResource("ResDentalOff")
                End If

            Case "CmdOptOral"
                IntraOralVisible = Not IntraOralVisible
                If IntraOralVisible Then
                    CType(B.Content, Image).Source = Me.FindResource("ResOralOn")
                Else
                    CType(B.Content, Image).Source = Me.FindResource("ResOralOff")
                End If

            Case "CmdOptSetPicture"
                LayoutVisible = Not LayoutVisible
                If LayoutVisible Then
                    CType(B.Content, Image).Source = Me.FindResource("ResSetPictureOn")
                Else
                    CType(B.Content, Image).Source = Me.FindResource("ResSetPictureOff")
                End If

            Case "CmdOptClinical"
                ClinicalVisible = Not ClinicalVisible
                If ClinicalVisible Then
                    CType(B.Content, Image).Source = Me.FindResource("ResClinicalOn")
                Else
                    CType(B.Content, Image).Source = Me.FindResource("ResClinicalOff")
                End If

            Case "CmdOptEtc"
                EtcVisible = Not EtcVisible
                If EtcVisible Then
                    CType(B.Content, Image).Source = Me.FindResource("ResEtcOn")
                Else
                    CType(B.Content, Image).Source = Me.FindResource("ResEtcOff")
                End If

        End Select
    End Sub

    ''' <summary>
    ''' Maps position j to 9 - j for blocks 1 and 4 (1 → 8, 8 → 1) and returns j unchanged for
    ''' blocks 2 and 3. In the mirrored blocks, positions outside 1–8 give 0.
    ''' </summary>
    Private Function ReverseNo(Mode As Integer, No As Integer) As Integer
        If Mode = 1 Or Mode = 4 Then
            Select Case No
                Case 1 : Return 8
                Case 2 : Return 7
                Case 3 : Return 6
                Case 4 : Return 5
                Case 5 : Return 4
                Case 6 : Return 3
                Case 7 : Return 2
                Case 8 : Return 1
                Case Else : Return 0
            End Select
        Else
            Return No
        End If
    End Function
    ''' <summary>
    ''' Full-width digit label for numbers 1–8, and empty for anything else.
    ''' </summary>
    Private Function ReturnEikyushi(i2 As Integer) As String
        Select Case i2
            Case 1 : Return "１"
            Case 2 : Return "２"
            Case 3 : Return "３"
            Case 4 : Return "４"
            Case 5 : Return "５"
            Case 6 : Return "６"
            Case 7 : Return "７"
            Case 8 : Return "８"
            Case Else : Return ""
        End Select
    End Function
    ''' <summary>
    ''' Full-width letter label for numbers 1–5 (1 → Ａ, 5 → Ｅ), and empty otherwise. This matches
    ''' the number limit on state 2 in Ha_Click.
    ''' </summary>
    Private Function ReturnNyushi(i2 As Integer) As String
        Select Case i2
            Case 1 : Return "Ａ"
            Case 2 : Return "Ｂ"
            Case 3 : Return "Ｃ"
            Case 4 : Return "Ｄ"
            Case 5 : Return "Ｅ"
            Case Else : Return ""
        End Select
    End Function
    ''' <summary>
    ''' Styles a label from the current Shishiki value: selected labels are black at size 14, and
    ''' unselected ones are dark grey at size 10. States 0 and 1 both show the digit, so only size
    ''' and colour tell them apart. Parameter i is not used.
    ''' </summary>
    Private Sub SetNo(i As Integer, i2 As Integer, sNo As Integer, tb As TextBlock)
        If Shishiki(sNo) > 0 Then
            tb.Foreground = Brushes.Black
            tb.FontSize = 14
        Else
            tb.Foreground = New SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString("#333"))
            tb.FontSize = 10
        End If
        Select Case Shishiki(sNo)
            Case 0
                tb.Text = ReturnEikyushi(i2)
            Case 1
                tb.Text = ReturnEikyushi(i2)
            Case 2
                tb.Text = ReturnNyushi(i2)
        End Select
    End Sub

    ''' <summary>
    ''' Opens the shared calendar, starting at the box's date when it parses and at today otherwise.
    ''' It writes back yyyy/MM/dd only when the dialog is confirmed, and SetPicture later parses
    ''' that text with CDate.
    ''' </summary>
    Private Sub CmdCal1_Click(sender As Object, e As RoutedEventArgs) Handles CmdCal1.Click
        UI.Owner = Me
        If IsDate(tDate1.Text) Then
            UI.SelectedDate = CDate(tDate1.Text)
        Else
            UI.SelectedDate = Today
        End If
        If UI.ShowCalendar Then
            tDate1.Text = UI.SelectedDate.ToString("yyyy/MM/dd")
        End If
    End Sub

    ''' <summary>
    ''' An empty box means no lower date bound in SetPicture.
    ''' </summary>
    Private Sub CmdDateClear1_Click(sender As Object, e As RoutedEventArgs) Handles CmdDateClear1.Click
        tDate1.Text = ""
    End Sub

    Private Sub CmdCal2_Click(sender As Object, e As RoutedEventArgs) Handles CmdCal2.Click
        UI.Owner = Me
        If IsDate(tDate2.Text) Then
            UI.SelectedDate = CDate(tDate2.Text)
        Else
            UI.SelectedDate = Today
        End If
        If UI.ShowCalendar Then
            tDate2.Text = UI.SelectedDate.ToString("yyyy/MM/dd")
        End If
    End Sub

    ''' <summary>
    ''' An empty box means no upper date bound in SetPicture.
    ''' </summary>
    Private Sub CmdDateClear2_Click(sender As Object, e As RoutedEventArgs) Handles CmdDateClear2.Click
        tDate2.Text = ""
    End Sub
    ''' <summary>
    ''' Stores the chosen patient for the single-patient scope and shows the name. The Picture
    ''' argument is not used.
    ''' </summary>
    Private Sub SetPatient(k As KanjyaItem, Optional Picture As Boolean = True)
        KI = k
        tKanjya.Text = KI.KanjyaMei
    End Sub
    ''' <summary>
    ''' A separate UIHelper is created here, so the patient search does not touch the Owner or
    ''' SelectedDate of the shared UI helper.
    ''' </summary>
    Private Sub CmdKarute_Click(sender As Object, e As RoutedEventArgs) Handles CmdKarute.Click
        Dim U As New UIHelper(gr, BS)
        U.Owner = Me
        If U.PatientSearch Then
            SetPatient(U.KI)
        End If
    End Sub

    ''' <summary>
    ''' Loads the tag and category masters into toggle buttons whose DataContext is the master item,
    ''' and CmdSearch_Click reads Meisyo back from DataContext. If LoadXmlClass returns Nothing,
    ''' that panel stays empty.
    ''' </summary>
    Private Sub WinSearch_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Dim MList = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\Fusen.xml"), GetType(List(Of BikoMasterItem)))
        If MList IsNot Nothing Then
            For Each M As BikoMasterItem In MList
                Dim B As New ToggleButton
                B.FocusVisualStyle = Nothing
                B.Tag = M.Meisyo
                B.Width = 140
                B.Height = 30
                B.Margin = New Thickness(0, 10, 0, 0)
                B.DataContext = M
                B.Template = Me.FindResource("ButtonTemplate5")
                LstFusen.Children.Add(B)
            Next
        End If
        MList = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\KanjyaKbn.xml"), GetType(List(Of BikoMasterItem)))
        If MList IsNot Nothing Then
            For Each M As BikoMasterItem In MList
                Dim B As New ToggleButton
                B.FocusVisualStyle = Nothing
                B.Tag = M.Meisyo
                B.Width = 140
                B.Height = 30
                B.Margin = New Thickness(0, 10, 0, 0)
                B.DataContext = M
                B.Template = Me.FindResource("ButtonTemplate5")
                LstKbn.Children.Add(B)
            Next
        End If

        tDate1.Text = ""
        tDate2.Text = ""
        ' Re-reads the owner's patient by its number, so the single-patient scope is ready. The
        ' name box stays blank because the no-patient radio is checked just below.
        If OwnerKI IsNot Nothing Then
            KI = gr.GetKanjya(OwnerKI.KaruteNo, True)
        End If
        ' Checking these radios fires RbK_Checked, which clears tKanjya. It also makes the first
        ' search cover all patients with no grid filter.
        RbKNo.IsChecked = True
        RbSNo.IsChecked = True
    End Sub

    ''' <summary>
    ''' Creates the thumbnail file if it does not exist yet, then loads it. If loading fails, the
    ''' item is skipped without a message, so fewer tiles than PictureList entries can appear.
    ''' </summary>
    Private Sub PictureAdd(Item As PictureItem)
        Dim IM As New BitmapImage
        If Not NFil.FileExt(MakeThumbnail.GetThumFileName(Item.Filename)) Then
            MakeThumbnail.GetThumImage(Item.Filename, MakeThumbnail.GetThumFileName(Item.Filename))
        End If

        If Functions.ReadBitmapImageFromStream(IM, MakeThumbnail.GetThumFileName(Item.Filename)) Then
            Item.ThumImage = IM
            ' The ToggleButton must be child 0 and the zoom Button child 1, because IL_MouseUp and
            ' both export handlers cast Children(0). Grid.Tag holds the PictureItem for zoom and
            ' export.
            Dim G As New Grid

            Dim TB As New ToggleButton
            TB.DataContext = Item
            TB.Template = Me.FindResource("ButtonTemplateList")
            TB.VerticalAlignment = VerticalAlignment.Top
            TB.HorizontalAlignment = Windows.HorizontalAlignment.Center
            TB.Margin = New Thickness(0, 0, 0, 0)
            TB.Tag = "0"
            G.Background = Brushes.White
            G.Height = 150
            G.Width = 180
            G.Tag = Item

            Dim B As New Button
            B.Template = Me.FindResource("ButtonTemplateZoom")
            B.VerticalAlignment = VerticalAlignment.Top
            B.HorizontalAlignment = Windows.HorizontalAlignment.Right
            B.Margin = New Thickness(0, 8, 12, 0)
            B.Width = 20
            B.Height = 20
            TB.Tag = "1"

            AddHandler B.Click, AddressOf CmdPicZoom_Click
            AddHandler TB.Click, AddressOf Item_Click

            G.Children.Add(TB)
            G.Children.Add(B)
            G.Margin = New Thickness(10, 10, 0, 0)
            IL.Children.Add(G)
        End If
    End Sub

    ''' <summary>
    ''' Tints the tile blue while its toggle is checked. Exporting the checked tiles reads
    ''' IsChecked, not the colour.
    ''' </summary>
    Private Sub Item_Click(sender As Object, e As RoutedEventArgs)
        Dim TB = CType(sender, ToggleButton)
        If TB.IsChecked = True Then
            CType(TB.Parent, Grid).Background = New SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString("#5593D7"))
        Else
            CType(TB.Parent, Grid).Background = Brushes.White
        End If
    End Sub

    ''' <summary>
    ''' Loads the full-size image on first zoom and caches it on the PictureItem so later zooms
    ''' reuse it. If reading fails, the overlay is not shown.
    ''' </summary>
    Private Sub CmdPicZoom_Click(sender As Object, e As RoutedEventArgs)
        Dim btn As Button = CType(sender, Button)
        Dim G As Grid = CType(btn.Parent, Grid)
        Dim PI As PictureItem = CType(G.Tag, PictureItem)
        If PI.FullImage Is Nothing Then
            Dim IM As New BitmapImage
            If Not Functions.ReadBitmapImageFromStream(IM, PI.Filename) Then
                Exit Sub
            Else
                PI.FullImage = IM
            End If
        End If
        GrayB.Visibility = Windows.Visibility.Visible
        ZoomGrid.Visibility = Windows.Visibility.Visible
        ZoomImg.Source = PI.FullImage
    End Sub

    ''' <summary>
    ''' When a left-button release reaches the tile panel, every tile is unchecked and its
    ''' background reset. The loop expects every child of IL to be a Grid built by PictureAdd.
    ''' </summary>
    Private Sub IL_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles IL.MouseLeftButtonUp
        For Each G As Grid In IL.Children
            CType(G.Children(0), ToggleButton).IsChecked = False
            G.Background = Brushes.White
        Next
    End Sub
    ''' <summary>
    ''' Shows KI's name only under the single-patient choice. Blanking the box does not clear KI, so
    ''' switching back shows the name again.
    ''' </summary>
    Private Sub RbK_Checked(sender As Object, e As RoutedEventArgs) Handles RbKYes.Checked, RbKNo.Checked
        If RbKNo.IsChecked = True Then
            tKanjya.Text = ""
        Else
            If KI IsNot Nothing Then
                tKanjya.Text = KI.KanjyaMei
            End If
        End If
    End Sub

    ''' <summary>
    ''' Turns the grid into KShishiki codes. UseShishiki becomes True if any button is selected,
    ''' then is cleared if the "none" radio is checked or no radio is. With no buttons selected it
    ''' stays False whichever radio is chosen.
    ''' </summary>
    Private Sub CmdSearch_Click(sender As Object, e As RoutedEventArgs) Handles CmdSearch.Click
        KShishiki.Clear()
        UseShishiki = False
        For i = 0 To 50
            If Shishiki(i) = 1 Then
                KShishiki.Add(i)
                UseShishiki = True
            ElseIf Shishiki(i) = 2 Then
                KShishiki.Add(i + 40)
                UseShishiki = True
            End If
        Next
        If RbSNo.IsChecked = True Then
            UseShishiki = False
        ElseIf RbSLike.IsChecked = True Then
            ShishikiMode = 1
        ElseIf RbSYes.IsChecked = True Then
            ShishikiMode = 2
        Else
            UseShishiki = False
        End If
        ' Results of the previous search are cleared before the patient check, so the no-patient
        ' message below leaves the tile panel empty.
        KanjyaKbn = New List(Of String)
        KanjyaList2 = New List(Of KanjyaItem)
        FusenList = New List(Of String)
        PictureList.Clear()
        IL.Children.Clear()

        For Each TB As ToggleButton In LstKbn.Children
            If TB.IsChecked = True Then
                KanjyaKbn.Add(CType(TB.DataContext, BikoMasterItem).Meisyo)
            End If
        Next
        For Each TB As ToggleButton In LstFusen.Children
            If TB.IsChecked = True Then
                FusenList.Add(CType(TB.DataContext, BikoMasterItem).Meisyo)
            End If
        Next

        ' The single-patient scope needs a KI from the owner or the patient search; without one
        ' the search stops here.
        If RbKYes.IsChecked = True And KI IsNot Nothing Then
            KanjyaList2.Add(KI)
        ElseIf RbKYes.IsChecked = True Then
            MessageBox.Show("患者が指定されていません")
            Exit Sub
        Else
            ' Patient folders are the numeric names under the base folder, and AddKanjya loads
            ' each one in parallel.
            If KanjyaList.Count = 0 Then
                Dim DI As New DirectoryInfo(gr.GetBaseFolder())
                Dim SL As New List(Of String)
                For Each DI2 As DirectoryInfo In DI.GetDirectories
                    If IsNumeric(DI2.Name) Then
                        SL.Add(DI2.Name)
                    End If
                Next
                Parallel.ForEach(SL, AddressOf AddKanjya)
            End If
            If KanjyaList.Count > 0 Then
                ' With categories chosen, CheckKanjyaKbn keeps a patient if any one category
                ' matches. Without them, the whole cached list is used as it is.
                If KanjyaKbn.Count > 0 Then
                    Parallel.ForEach(KanjyaList, AddressOf CheckKanjyaKbn)
                Else
                    KanjyaList2 = KanjyaList
                End If
            End If
        End If

        ' Copies the UI values before SetPicture runs on worker threads. The visibility flags,
        ' FusenList, KShishiki and ShishikiMode are also read there and must not change during the
        ' scan.
        Date1 = tDate1.Text
        Date2 = tDate2.Text
        Biko = tBiko.Text
        Parallel.ForEach(KanjyaList2, AddressOf SetPicture)

        ' Above 1000 hits: Yes exports every hit straight to a folder and ends without showing
        ' tiles, No falls through to display, and Cancel stops. The Exit Sub after the Try also
        ' ends the Yes path when the folder dialog is cancelled.
        If PictureList.Count > 1000 Then
            Select Case MessageBox.Show("検索結果が" & CStr(PictureList.Count) & "件です。表示に時間がかかったり、ハングアップする可能性があります。" & vbNewLine & "直接エクスポートしますか", "確認", MessageBoxButton.YesNoCancel, MessageBoxImage.Question)
                Case MessageBoxResult.Yes
                    Using f As New System.Windows.Forms.FolderBrowserDialog
                        Dim M As WinMater = Nothing
                        Try
                            ' The last export folder is stored in the registry and used as the
                            ' dialog's starting folder.
                            Dim strPath = CStr(Functions.GetRegData("LAST_EXPORT_FOLDER", ""))
                            If strPath <> "" Then
                                f.SelectedPath = strPath
                            End If
                            If f.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                                Functions.SetRegData("LAST_EXPORT_FOLDER", f.SelectedPath, Microsoft.Win32.RegistryValueKind.String)
                                Dim PE As New Functions.PictureExport(gr, BS, Nothing, f.SelectedPath)
                                Me.IsEnabled = False
                                M = New WinMater
                                ' The progress maximum is the item count plus one. This window is
                                ' disabled while the loop runs on the UI thread, and DoEvents
                                ' keeps the progress window repainting.
                                M.PB.Maximum = PictureList.Count + 1
                                M.Owner = Me
                                M.Show()

                                For Each PI In PictureList
                                    PE.PictureExportSave(PI.Filename, PI.IInfo.ImageDate, PI.IInfo.ID, PI.KI, Nothing)
                                    M.PB.Value += 1
                                    M.DoEvents()
                                Next
                                M.Close()
                                Me.IsEnabled = True
                                MessageBox.Show("エクスポートが完了しました")
                            End If
                        Catch ex As Exception
                            If M IsNot Nothing Then M.Close()
                            Me.IsEnabled = True
                            MessageBox.Show("エラーが発生し、処理を中止しました")
                        End Try
                        Exit Sub
                    End Using
                Case MessageBoxResult.No
                Case MessageBoxResult.Cancel
                    Exit Sub
            End Select
        End If
        ' Newest images come first. Tiles are added one at a time on the UI thread, which is why
        ' large counts get the warning above.
        Dim ss = From any In PictureList Order By any.IInfo.ImageDate Descending
        Dim Cnt As Integer = 0
        For Each f In ss
            PictureAdd(f)
            Cnt = Cnt + 1
        Next
        ' Cnt counts the items passed to PictureAdd, so it is 0 only when no image matched, not
        ' when thumbnails failed to load.
        If Cnt = 0 Then
            MessageBox.Show("検索条件に合う画像はありませんでした。", "確認", MessageBoxButton.OK)
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Runs in parallel for each folder name. Patients that fail to load or have no KaruteNo are
    ''' dropped, and the lock serialises concurrent adds to KanjyaList.
    ''' </summary>
    Private Sub AddKanjya(ss As String)
        Dim k = gr.GetKanjya(ss, True)
        If k IsNot Nothing AndAlso Not String.IsNullOrEmpty(k.KaruteNo) Then
            SyncLock KanjyaList
                KanjyaList.Add(k)
            End SyncLock
        End If
    End Sub
    ''' <summary>
    ''' Adds the patient once, at the first selected category found in its KanjyaKbn, then stops.
    ''' Patients whose KanjyaKbn is Nothing are never added.
    ''' </summary>
    Private Sub CheckKanjyaKbn(k As KanjyaItem)
        For Each Kbn As String In KanjyaKbn
            If k.KanjyaKbn IsNot Nothing Then
                If k.KanjyaKbn.IndexOf(Kbn) > -1 Then
                    SyncLock KanjyaList2
                        KanjyaList2.Add(k)
                    End SyncLock
                    Exit Sub
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Scans every .jpg under the patient's folder, including subfolders. A file is considered only
    ''' if CheckLoadFileName accepts it and a same-named .xml metadata file sits beside it; for
    ''' example, a.jpg needs a.xml.
    ''' </summary>
    Private Sub SetPicture(k As KanjyaItem)
        Dim DI As New DirectoryInfo(gr.GetPatientFolder(k.KaruteNo))
        For Each FI As FileInfo In DI.GetFiles("*.jpg", SearchOption.AllDirectories)
            Try
                If CheckLoadFile.CheckLoadFileName(FI) Then
                    Dim XmlFName As String = Path.Combine(FI.DirectoryName, Path.GetFileNameWithoutExtension(FI.Name) & ".xml")
                    If NFil.FileExt(XmlFName) Then
                        Dim IInfo As ImageInfomation = GlobalRegistry.NXmlClass.LoadXmlClass(XmlFName, GetType(ImageInfomation))
                        Dim AddF As Boolean = True
                        ' Hidden images are dropped. When tags are selected, an image must carry
                        ' every selected tag, and an image with no tags fails.
                        If IInfo.Visible = True Then
                            If FusenList.Count > 0 Then
                                If IInfo.Fusen IsNot Nothing Then
                                    For Each F In FusenList
                                        If IInfo.Fusen.IndexOf(F) < 0 Then
                                            AddF = False
                                            Exit For
                                        End If
                                    Next
                                Else
                                    AddF = False
                                End If
                            End If
                        Else
                            AddF = False
                        End If
                        If AddF = True Then
                            Dim AddP As Boolean = True
                            ' Type value 9 is always excluded, and the checks after it drop each
                            ' type whose toggle is off.
                            If IInfo.ImageType = 9 Then
                                AddP = False
                            End If

                            If IInfo.ImageType = ImageTypeEnum.CT And CTVisible = False Then
                                AddP = False
                            End If
                            If IInfo.ImageType = ImageTypeEnum.Panorama And PanoVisible = False Then
                                AddP = False
                            End If
                            If IInfo.ImageType = ImageTypeEnum.Dental And DentalVisible = False Then
                                AddP = False
                            End If
                            If IInfo.ImageType = ImageTypeEnum.IntraOral And IntraOralVisible = False Then
                                AddP = False
                            End If
                            If IInfo.ImageType = ImageTypeEnum.Clinical And ClinicalVisible = False Then
                                AddP = False
                            End If
                            If IInfo.ImageType = ImageTypeEnum.SetPicture And LayoutVisible = False Then
                                AddP = False
                            End If
                            If IInfo.ImageType = ImageTypeEnum.Other And EtcVisible = False Then
                                AddP = False
                            End If
                            ' Mode 1 keeps the image if any selected code has a D value other than
                            ' empty or "0"; a code that throws on D is skipped. Mode 2 walks D
                            ' indices 0–90 and requires the set of marked indices to equal
                            ' KShishiki exactly. For example, selecting only 23 rejects an image
                            ' that also marks 24.
                            If UseShishiki Then
                                Dim AddSS = False
                                If ShishikiMode = 1 Then
                                    For Each k2 In KShishiki
                                        Try
                                            If IInfo.D(k2) <> "" And IInfo.D(k2) <> "0" Then
                                                AddSS = True
                                                Exit For
                                            End If
                                        Catch ex As Exception

                                        End Try
                                    Next
                                Else
                                    AddSS = True
                                    For k2 = 0 To 90
                                        If IInfo.D(k2) <> "" And IInfo.D(k2) <> "0" Then
                                            If KShishiki.IndexOf(k2) < 0 Then
                                                AddSS = False
                                                Exit For
                                            End If
                                        Else
                                            If KShishiki.IndexOf(k2) > -1 Then
                                                AddSS = False
                                                Exit For
                                            End If
                                        End If
                                    Next

                                End If
                                If AddSS = False Then
                                    AddP = False
                                End If
                            End If
                            ' The note filter is a case-sensitive substring match. Once any note
                            ' text is entered, an image with no note fails.
                            If Biko <> "" Then
                                If Not String.IsNullOrEmpty(IInfo.Biko) Then
                                    If IInfo.Biko.IndexOf(Biko) < 0 Then
                                        AddP = False
                                    End If
                                Else
                                    AddP = False
                                End If
                            End If

                            ' Both dates are inclusive bounds: images earlier than Date1 or later
                            ' than Date2 are dropped. The text is parsed again for every file.
                            If Date1 <> "" Then
                                If IInfo.ImageDate < CDate(Date1) Then
                                    AddP = False
                                End If

                            End If
                            If Date2 <> "" Then
                                If IInfo.ImageDate > CDate(Date2) Then
                                    AddP = False
                                End If

                            End If
                            If AddP Then
                                Dim PI As New PictureItem
                                PI.Filename = FI.FullName
                                PI.IInfo = IInfo
                                PI.KI = k
                                ' The caption is the patient name followed by the image date as
                                ' yy/M/d in parentheses.
                                PI.Meisyo = k.KanjyaMei & "(" & IInfo.ImageDate.ToString("yy/M/d") & ")"
                                ' PictureList is shared by all worker threads, so each add takes
                                ' the lock.
                                SyncLock PictureList
                                    PictureList.Add(PI)
                                End SyncLock
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                ' A failure on one file, such as unreadable metadata, skips only that file. When a
                ' debugger is attached, execution pauses here.
                If Debugger.IsAttached Then
                    Debugger.Break()
                End If
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Clicking the grey backdrop or the zoomed image hides the overlay. The cached FullImage stays
    ''' on the PictureItem.
    ''' </summary>
    Private Sub GrayB_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles GrayB.MouseLeftButtonUp
        ZoomGrid.Visibility = Windows.Visibility.Collapsed
        GrayB.Visibility = Windows.Visibility.Collapsed
    End Sub

    Private Sub ZoomImg_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles ZoomImg.MouseLeftButtonUp
        ZoomGrid.Visibility = Windows.Visibility.Collapsed
        GrayB.Visibility = Windows.Visibility.Collapsed
    End Sub

    ''' <summary>
    ''' Exports only the checked tiles and passes Nothing as the last argument, while the progress
    ''' bar counts every tile. Unlike Export All, it shows no completion message.
    ''' </summary>
    Private Sub CmdExport_Click(sender As Object, e As RoutedEventArgs) Handles CmdExport.Click

        Using f As New System.Windows.Forms.FolderBrowserDialog
            Dim M As WinMater = Nothing
            Try
                Dim strPath = CStr(Functions.GetRegData("LAST_EXPORT_FOLDER", ""))
                If strPath <> "" Then
                    f.SelectedPath = strPath
                End If
                If f.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    Functions.SetRegData("LAST_EXPORT_FOLDER", f.SelectedPath, Microsoft.Win32.RegistryValueKind.String)
                    Dim PE As New Functions.PictureExport(gr, BS, Nothing, f.SelectedPath)
                    Me.IsEnabled = False
                    M = New WinMater
                    M.PB.Maximum = IL.Children.Count + 1
                    M.Owner = Me
                    M.Show()

                    For Each G1 As Grid In IL.Children
                        Dim T1 As ToggleButton = CType(G1.Children(0), ToggleButton)
                        If T1.IsChecked = True Then
                            Dim PI As PictureItem = CType(G1.Tag, PictureItem)
                            PE.PictureExportSave(PI.Filename, PI.IInfo.ImageDate, PI.IInfo.ID, PI.KI, Nothing)
                        End If
                        M.PB.Value += 1
                        M.DoEvents()
                    Next
                    M.Close()
                    Me.IsEnabled = True
                End If
            Catch ex As Exception
                If M IsNot Nothing Then M.Close()
                Me.IsEnabled = True
                MessageBox.Show("エラーが発生し、処理を中止しました")
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Exports every displayed tile and is the only handler here that passes the image metadata as
    ''' the last argument. Hits hidden because their thumbnail failed to load are not included.
    ''' </summary>
    Private Sub CmdExportAll_Click(sender As Object, e As RoutedEventArgs) Handles CmdExportAll.Click
        Using f As New System.Windows.Forms.FolderBrowserDialog
            Dim M As WinMater = Nothing
            Try
                Dim strPath = CStr(Functions.GetRegData("LAST_EXPORT_FOLDER", ""))
                If strPath <> "" Then
                    f.SelectedPath = strPath
                End If
                If f.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    Functions.SetRegData("LAST_EXPORT_FOLDER", f.SelectedPath, Microsoft.Win32.RegistryValueKind.String)
                    Dim PE As New Functions.PictureExport(gr, BS, Nothing, f.SelectedPath)
                    Me.IsEnabled = False
                    M = New WinMater
                    M.PB.Maximum = IL.Children.Count + 1
                    M.Owner = Me
                    M.Show()

                    For Each G1 As Grid In IL.Children
                        Dim T1 As ToggleButton = CType(G1.Children(0), ToggleButton)
                        Dim PI As PictureItem = CType(G1.Tag, PictureItem)
                        PE.PictureExportSave(PI.Filename, PI.IInfo.ImageDate, PI.IInfo.ID, PI.KI, PI.IInfo)
                        M.PB.Value += 1
                        M.DoEvents()
                    Next
                    M.Close()
                    Me.IsEnabled = True
                    MessageBox.Show("エクスポートが完了しました")
                End If
            Catch ex As Exception
                If M IsNot Nothing Then M.Close()
                Me.IsEnabled = True
                MessageBox.Show("エラーが発生し、処理を中止しました")
            End Try
        End Using
    End Sub

    Private Sub CmdClose_Click(sender As Object, e As RoutedEventArgs) Handles CmdClose.Click
        Me.Close()
    End Sub
End Class
