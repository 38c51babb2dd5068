' Provides a window for searching, adding, editing, deleting and exporting general-purpose records
' (HanyoData) kept in Master\HanyoData.xml under the base folder. On load it takes a file lock
' through HanyoFile, loads the record, item and category lists, and builds one radio button per
' category. Clicking a category fills the item toggle list, and CmdSearch_Click draws one bordered
' grid row per result. Each row's Grid.Tag holds an LstItem, which the edit, delete and export
' handlers read back. Every add, edit or delete rewrites the whole hdLst through Hanyo.Save, and
' the lock file is removed on closing only when the lock was held.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Automation.Peers
Imports System.ComponentModel

Public Class WinData
    ''' <summary>
    ''' The four Boolean arguments are passed to GlobalRegistry as they stand. BS and UI below are
    ''' built from this instance, so the field order matters: gr must exist before they are
    ''' initialised.
    ''' </summary>
    Property gr As GlobalRegistry = New GlobalRegistry(False, True, False, False)
    Property BS As BaseSettingInfo = gr.BS
    Property UI As UIHelper = New UIHelper(gr, BS)
    ''' <summary>
    ''' Is used for the lock, search, save and CSV line formatting. Its lock file is deleted in
    ''' WinData_Closing.
    ''' </summary>
    Dim Hanyo As HanyoFile = New HanyoFile(gr)
    ''' <summary>
    ''' Holds the current patient. It comes from the -c switch, the patient search or a reset in
    ''' RbK_Checked. When RbKYes is checked, it filters searches and HitTest.
    ''' </summary>
    Dim KI As KanjyaItem

    Dim WinOpe As WindowOperation

    ''' <summary>
    ''' Holds the chart number given after -c on the command line. It stays empty when the switch is
    ''' absent.
    ''' </summary>
    Dim KNo As String

    ''' <summary>
    ''' Is set by the -p or /p switch.
    ''' </summary>
    Dim PlusMode As Boolean = False
    ''' <summary>
    ''' Lists all items of all categories. MakeKomokuList filters it by category name, and it is
    ''' passed to WinDataSub for input and editing.
    ''' </summary>
    Dim KomokuLst As New List(Of HanyoKomoku)
    ''' <summary>
    ''' Is kept in the same order as the radio buttons in LstBunrui. The exports index it with the
    ''' position returned by FindSelectedBunruiMeisyo.
    ''' </summary>
    Dim BunruiLst As New List(Of HanyoBunrui)
    ''' <summary>
    ''' Holds every record in the file, not just those on screen. Save always writes this whole
    ''' list.
    ''' </summary>
    Dim hdLst As New List(Of HanyoData)
    ''' <summary>
    ''' Becomes True when the lock could not be taken and the user chose to open read-only. Rows are
    ''' then drawn without edit or delete buttons, and the lock file is left alone on closing.
    ''' </summary>
    Dim ReadOnlyFlg As Boolean = False

    ''' <summary>
    ''' Holds the bounds last parsed in CmdSearch_Click and read by HitTest when a newly input
    ''' record is checked against the current filter.
    ''' </summary>
    Dim StartDate As Date
    Dim EndDate As Date

    ''' <summary>
    ''' Exits the process before the window shows if the base settings could not be read or the
    ''' licence check fails. Otherwise it reads command-line switches and resolves the patient given
    ''' by -c.
    ''' </summary>
    Public Sub New()

        InitializeComponent()
        WinOpe = New WindowOperation(Me, "OtherData")

        If BS Is Nothing Then
            MessageBox.Show("初期設定を読めませんでした。" & vbCrLf & "初期設定が終わっていないかデータフォルダにアクセスできません")
            Environment.Exit(0)
        End If

        If Not gr.CheckLicense(Nothing) Then
            MessageBox.Show("ライセンス登録を行ってください")
            Environment.Exit(0)
        End If

        ' Element 0 is the program path, so scanning starts at 1. Switches are compared in lower
        ' case. For example, "/C 1234 -P" sets KNo to "1234" and PlusMode to True. The value after
        ' -c is also visited by the loop, but it matches no case.
        Dim arg As String() = System.Environment.GetCommandLineArgs()
        If arg.Length > 1 Then
            For t As Integer = 1 To arg.Length - 1
                Dim txt As String = StrConv(arg(t), VbStrConv.Lowercase)
                Select Case txt
                    Case "-c", "/c"
                        ' Guards against -c being the last argument, in which case KNo stays
                        ' empty.
                        If arg.Length > t + 1 Then
                            KNo = arg(t + 1)
                        End If
                    Case "-p", "/p"
                        PlusMode = True
                End Select
            Next
        End If

        ' Loads the patient once up front so that WinData_Loaded can show the name and preselect
        ' RbKYes.
        If KNo <> "" Then
            KI = gr.GetKanjya(KNo, True)
        End If


    End Sub

    ''' <summary>
    ''' Deletes the lock file only if this window took the lock. A read-only window must not remove
    ''' the lock of the other PC that holds it.
    ''' </summary>
    Private Sub WinData_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        If Not ReadOnlyFlg Then
            NFil.FileDelete(Hanyo.LockFile)
        End If


        WinOpe.SaveWindowPosition()

    End Sub

    ''' <summary>
    ''' The lock attempt comes before loading so that the user can choose read-only mode. If the
    ''' lock fails and the user answers No, the window continues with ReadOnlyFlg False, as if it
    ''' held the lock.
    ''' </summary>
    Private Sub WinData_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        WinOpe.LoadWindowPosition()

        If Not Hanyo.Lock() Then
            Dim msg As String = "他のPCで汎用データが開かれています。読み取り専用で開きますか" & vbCrLf & vbCrLf
            msg &= "双方でデータを保存すると保存データの一部が欠落する可能性がございます。"
            If MessageBox.Show(msg, "", vbYesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                ReadOnlyFlg = True
                ' In read-only mode new input is blocked here, and MakeListRow leaves out the edit
                ' and delete buttons.
                CmdInput.IsEnabled = False
            End If
        End If

        ' A Nothing result is treated as unreadable data only when the file exists. A missing file
        ' just starts an empty list, while an existing file that could not be read triggers an
        ' urgent warning.
        hdLst = CType(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder, "Master\HanyoData.xml"), GetType(List(Of HanyoData))), List(Of HanyoData))
        If hdLst Is Nothing Then
            If NFil.FileExt(NFil.GetFullPath(gr.GetBaseFolder, "Master\HanyoData.xml")) Then
                MessageBox.Show("データ破損の可能性があります。" & vbCrLf & _
                                "大至急サポートセンターまでお問い合わせください" & vbCrLf & vbCrLf & _
                                "汎用入力を使用しないことをお勧めします。", "緊急", MessageBoxButton.OK, MessageBoxImage.Warning)
            End If

            hdLst = New List(Of HanyoData)
        End If

        ' A missing or unreadable item file gives an empty list, so the category buttons later
        ' show no items.
        KomokuLst = CType(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder, "Master\HanyoKomoku.xml"), GetType(List(Of HanyoKomoku))), List(Of HanyoKomoku))
        If KomokuLst Is Nothing Then
            KomokuLst = New List(Of HanyoKomoku)
        End If

        BunruiLst = CType(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder, "Master\HanyoBunrui.xml"), GetType(List(Of HanyoBunrui))), List(Of HanyoBunrui))

        ' Each category becomes a radio button whose DataContext is the HanyoBunrui itself. The
        ' buttons are added in list order, which keeps the child index equal to the BunruiLst
        ' index.
        If BunruiLst IsNot Nothing Then

            For Each itm In BunruiLst
                Dim btn As RadioButton = New System.Windows.Controls.RadioButton
                btn.FocusVisualStyle = Nothing
                btn.Tag = itm.Meisyo
                btn.Width = 185
                btn.Height = 30
                btn.Margin = New Thickness(0, 10, 0, 0)
                btn.DataContext = itm
                btn.Template = FindResource("ButtonTemplate7")
                AddHandler btn.Click, AddressOf CmdBunrui_Click
                LstBunrui.Children.Add(btn)
            Next

        Else
            BunruiLst = New List(Of HanyoBunrui)
        End If

        ' Resets the item list, result rows and date boxes, and defaults to no patient filter.
        ' RbKYes is then checked only when a patient came from -c. Checking RbKNo first fires
        ' RbK_Checked, which re-reads KI from KNo.
        LstKomoku.Children.Clear()
        StcKomoku.Children.Clear()
        tDate1.Text = ""
        tDate2.Text = ""
        RbKNo.IsChecked = True
        If KI Is Nothing Then
            tKanjya.Text = ""
        Else
            RbKYes.IsChecked = True
            tKanjya.Text = KI.KanjyaMei
        End If


    End Sub

    ''' <summary>
    ''' Opens the calendar at the date already in the box, or at today if the text is not a date. It
    ''' writes back in yyyy/MM/dd form only when the calendar returns True.
    ''' </summary>
    Private Sub CmdCal1_Click(sender As Object, e As RoutedEventArgs) Handles CmdCal1.Click
        UI.Owner = Me
        If IsDate(tDate1.Text) Then
            UI.SelectedDate = tDate1.Text
        Else
            UI.SelectedDate = Today
        End If
        If UI.ShowCalendar() Then
            tDate1.Text = UI.SelectedDate.ToString("yyyy/MM/dd")
        End If
    End Sub

    Private Sub CmdDateClear1_Click(sender As Object, e As RoutedEventArgs) Handles CmdDateClear1.Click
        tDate1.Text = ""
    End Sub

    Private Sub CmdCal2_Click(sender As Object, e As RoutedEventArgs) Handles CmdCal2.Click
        UI.Owner = Me
        If IsDate(tDate2.Text) Then
            UI.SelectedDate = tDate2.Text
        Else
            UI.SelectedDate = Today
        End If
        If UI.ShowCalendar() Then
            tDate2.Text = UI.SelectedDate.ToString("yyyy/MM/dd")
        End If
    End Sub

    Private Sub CmdDateClear2_Click(sender As Object, e As RoutedEventArgs) Handles CmdDateClear2.Click
        tDate2.Text = ""
    End Sub

    ''' <summary>
    ''' Uses its own UIHelper instance for the patient search. If the search is cancelled, the
    ''' current patient and filter stay unchanged.
    ''' </summary>
    Private Sub CmdKarute_Click(sender As Object, e As RoutedEventArgs) Handles CmdKarute.Click
        Dim UI As UIHelper = New UIHelper(gr, BS)
        UI.Owner = Me
        If UI.PatientSearch Then
            KI = UI.KI
            tKanjya.Text = KI.KanjyaMei
            ' The chosen patient is the one searched for.
            RbKYes.IsChecked = True
        End If
    End Sub

    ''' <summary>
    ''' Switching category clears both the result rows and the item toggles before rebuilding the
    ''' items. This keeps rows and selections from one category from carrying into another.
    ''' </summary>
    Private Sub CmdBunrui_Click(sender As Object, e As RoutedEventArgs)
        StcKomoku.Children.Clear()
        Dim btn As RadioButton = sender
        Dim meisyo As String = CType(btn.DataContext, HanyoBunrui).Meisyo

        LstKomoku.Children.Clear()
        MakeKomokuList(meisyo)

    End Sub

    ''' <summary>
    ''' Handles both radio buttons. Choosing "no patient" clears the name and restores KI to the -c
    ''' patient, or to Nothing when there was none. Choosing "patient" only shows the name of the KI
    ''' already held.
    ''' </summary>
    Private Sub RbK_Checked(sender As Object, e As RoutedEventArgs) Handles RbKNo.Checked, RbKYes.Checked
        If RbKNo.IsChecked Then
            tKanjya.Text = ""
            If KNo <> "" Then
                KI = gr.GetKanjya(KNo, True)
            Else
                KI = Nothing
            End If
        Else
            If KI IsNot Nothing Then
                tKanjya.Text = KI.KanjyaMei
            End If
        End If


    End Sub

    ''' <summary>
    ''' Validates the filter, reads the date bounds, asks Hanyo.Search for matches in hdLst, then
    ''' draws the rows.
    ''' </summary>
    Private Sub CmdSearch_Click(sender As Object, e As RoutedEventArgs) Handles CmdSearch.Click

        Dim KNoLst As New List(Of String)
        ' With the patient filter on but no patient chosen, the search stops. With RbKNo checked,
        ' KNoLst stays empty and all patients match.
        If RbKYes.IsChecked AndAlso KI Is Nothing = False Then
            KNoLst.Add(KI.KaruteNo)
        ElseIf RbKYes.IsChecked Then
            MessageBox.Show("患者が指定されていません")
            Return
        End If

        ' A category is required because items and the date flag both depend on it.
        If FindSelectedBunruiMeisyo() = "" Then
            MessageBox.Show("分類名を選択して下さい")
            Return
        End If

        StcKomoku.Children.Clear()
        ' StartDate/EndDate are kept for HitTest. An empty box leaves the previous value in place,
        ' so HitTest also checks the box text. Text that is no date is not applied.
        If tDate1.Text <> "" AndAlso IsDate(tDate1.Text) Then
            StartDate = CDate(tDate1.Text)
        End If

        If tDate2.Text <> "" AndAlso IsDate(tDate2.Text) Then
            EndDate = CDate(tDate2.Text)
        End If

        Dim tBun As String = FindSelectedBunruiMeisyo()
        ' kBun is Nothing if no loaded category has the selected name. It is passed on to Search
        ' as found.
        Dim kBun As HanyoBunrui = BunruiLst.Where(Function(a) a.Meisyo = tBun).FirstOrDefault

        ' An empty item selection means every item of the category. Newest first; the row index
        ' also drives the alternating background.
        Dim lst1 As List(Of HanyoData) = Hanyo.Search(hdLst, If(RbKYes.IsChecked, KI.KaruteNo, Nothing), kBun, FindSelectedKomokuMeisyo(), tDate1.Text, tDate2.Text)
        If lst1.Count = 0 Then
            MessageBox.Show("検索結果が0件です")
            Exit Sub
        End If

        ' Because of AndAlso, the question is asked only above 1000 hits. Answering Yes makes the
        ' condition False and the rows are drawn. For example, with 1500 hits, answering No and
        ' then No leaves the list empty, since it was cleared before the search. Answering No and
        ' then Yes writes all 1500 hits to CSV without drawing them.
        If lst1.Count > 1000 AndAlso MessageBox.Show("検索結果が" & lst1.Count & "件です。" & vbCrLf & "表示に時間がかかりますが表示しますか", "", vbYesNo, MessageBoxImage.Question) = MessageBoxResult.No Then
            If MessageBox.Show("エキスポートしますか", "", vbYesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                ExportAll2(lst1)
                Exit Sub
            End If
        Else
            For i As Integer = 0 To lst1.Count - 1
                MakeListRow(lst1(i), i)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Decides whether one record belongs in the current result view. CmdInput_Click uses it to
    ''' append a newly saved record without searching again. The checks are: same category, same
    ''' patient number when filtering by patient, dates within bounds for dated categories, and item
    ''' among the toggled ones.
    ''' </summary>
    Private Function HitTest(cHd As HanyoData) As Boolean

        Dim tBun As String = FindSelectedBunruiMeisyo()
        Dim tKnm As List(Of String) = FindSelectedKomokuMeisyo()

        If cHd.BunruiMeisyo <> tBun Then
            Return False
        End If

        If KI IsNot Nothing Then
            If RbKYes.IsChecked Then
                ' Compares the values from GetPatientNo for both chart numbers rather than the raw
                ' chart numbers.
                If gr.GetPatientNo(cHd.KaruteNo) <> gr.GetPatientNo(KI.KaruteNo) Then
                    Return False
                End If
            End If
        End If

        ' The lookup is by the record's own category name. A record whose category is no longer in
        ' BunruiLst never matches.
        Dim kBun As HanyoBunrui = BunruiLst.Where(Function(a) a.Meisyo = cHd.BunruiMeisyo).FirstOrDefault

        If kBun Is Nothing Then
            Return False
        End If

        ' Date bounds apply only to categories with DateFlg set, and each bound only when its box
        ' is not empty. For example, start 2020/01/01 with an empty end box accepts any Seteibi on
        ' or after that start.
        If kBun.DateFlg Then
            If tDate1.Text <> "" AndAlso StartDate > cHd.Seteibi Then
                Return False
            End If

            If tDate2.Text <> "" AndAlso EndDate < cHd.Seteibi Then
                Return False
            End If
        End If

        ' No toggled item means every item matches. Otherwise the record's item name must be one
        ' of those toggled.
        If tKnm.Count > 0 Then
            If tKnm.Contains(cHd.KomokuMeisyo) = False Then
                Return False
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Builds one result row as a Border wrapping an 8-column Grid and either appends it or, when
    ''' intoFlg is True, replaces the existing child at idx. Column widths are fixed in pixels
    ''' except columns 2 and 5, which share the leftover width in a 150:101 ratio.
    ''' </summary>
    Private Sub MakeListRow(hd As HanyoData, idx As Integer, Optional intoFlg As Boolean = False)

        'グリッド生成
        Dim G As Grid = New Grid
        G.Height = 40

        ' Draws a right-edge separator line in every column except 6, so the edit and delete
        ' button columns 6 and 7 are not divided.
        For i As Integer = 0 To 7
            G.ColumnDefinitions.Add(New ColumnDefinition)
            If i <> 6 Then
                Dim L As Line = New Line
                L.X1 = 0
                L.X2 = 0
                L.Y1 = 0
                L.Y2 = G.Height
                L.HorizontalAlignment = HorizontalAlignment.Right
                L.Stroke = New System.Windows.Media.SolidColorBrush(ColorConverter.ConvertFromString("#B6B6CB"))
                L.StrokeThickness = 1
                Grid.SetColumn(L, i)
                G.Children.Add(L)
            End If
        Next


        ' Collects the row's record, patient, border, grid and text blocks. It is stored in
        ' Grid.Tag so that the edit handler and CSV export can reach them from a button or a row.
        Dim lstI As LstItem = New LstItem
        lstI.hd = hd

        Dim MB As Border = New Border
        MB.BorderBrush = New SolidColorBrush(ColorConverter.ConvertFromString("#B6B6CB"))
        MB.BorderThickness = New Thickness(0, 0, 0, 1)

        G.ColumnDefinitions(0).Width = New GridLength(96, GridUnitType.Pixel)
        G.ColumnDefinitions(1).Width = New GridLength(125, GridUnitType.Pixel)
        G.ColumnDefinitions(2).Width = New GridLength(150, GridUnitType.Star)
        G.ColumnDefinitions(3).Width = New GridLength(112, GridUnitType.Pixel)
        G.ColumnDefinitions(4).Width = New GridLength(86, GridUnitType.Pixel)
        G.ColumnDefinitions(5).Width = New GridLength(101, GridUnitType.Star)
        G.ColumnDefinitions(6).Width = New GridLength(54, GridUnitType.Pixel)
        G.ColumnDefinitions(7).Width = New GridLength(43, GridUnitType.Pixel)

        G.DataContext = hd

        ' Odd rows get the pale blue background and even rows white. The delete and edit handlers
        ' recompute this after a row is removed.
        If idx Mod 2 = 1 Then
            MB.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#F1F7FE"))
        Else
            MB.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#FFFFFF"))
        End If

        ' Creates text blocks for columns 0 to 6. Column 6 matches no case, so it gets an empty
        ' block under the edit button.
        For i As Integer = 0 To 6
            Dim t As TextBlock = New TextBlock

            t.VerticalAlignment = Windows.VerticalAlignment.Center
            t.FontFamily = FindResource("GlobalFont")
            t.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString("#333333"))
            t.FontSize = 14
            t.TextAlignment = TextAlignment.Left
            t.Margin = New Thickness(8, 0, 8, 0)
            Grid.SetColumn(t, i)

            Select Case i

                Case 0
                    lstI.t1 = t
                    ' Column 0 shows the value from GetPatientNo, not the raw chart number. Column
                    ' 1 is left empty when no patient is found for the chart number.
                    t.Text = gr.GetPatientNo(hd.KaruteNo)
                    t.HorizontalAlignment = HorizontalAlignment.Right
                Case 1
                    lstI.KI = gr.GetKanjya(hd.KaruteNo, True)
                    lstI.t2 = t
                    t.HorizontalAlignment = HorizontalAlignment.Left
                    If lstI.KI IsNot Nothing Then
                        t.Text = lstI.KI.KanjyaMei
                    End If
                Case 2
                    lstI.t3 = t
                    t.Text = hd.KomokuMeisyo
                    t.HorizontalAlignment = HorizontalAlignment.Left
                Case 3
                    lstI.t4 = t
                    ' A Seteibi equal to Nothing, the default Date, is shown as blank rather than
                    ' as that default value.
                    If hd.Seteibi <> Nothing Then
                        t.Text = hd.Seteibi.ToString("yyyy/MM/dd")
                    End If
                    t.HorizontalAlignment = HorizontalAlignment.Center
                Case 4
                    lstI.t5 = t
                    t.Text = hd.Value
                    t.HorizontalAlignment = HorizontalAlignment.Right
                Case 5
                    lstI.t6 = t
                    ' Line breaks in the remark are stripped so that it fits the single 40-pixel
                    ' row.
                    t.Text = hd.Biko.Replace(vbCr, "").Replace(vbLf, "")
                    t.HorizontalAlignment = HorizontalAlignment.Left
            End Select
            G.Children.Add(t)

        Next

        ' The edit and delete buttons exist only when not read-only. Both carry the record as
        ' DataContext so that their handlers know which record to act on.
        If ReadOnlyFlg = False Then
            Dim bmB As Button = New Button
            Grid.SetColumn(bmB, 6)
            bmB.Tag = "変更"
            bmB.Width = 46
            bmB.Height = 24
            bmB.Template = FindResource("ButtonTemplate4")
            bmB.VerticalAlignment = Windows.VerticalAlignment.Center
            bmB.HorizontalAlignment = Windows.HorizontalAlignment.Center
            bmB.Margin = New Thickness(8, 0, 0, 0)
            AddHandler bmB.Click, AddressOf CmdUpdate_Click
            bmB.IsEnabled = Not ReadOnlyFlg

            bmB.DataContext = hd

            G.Children.Add(bmB)

            Dim bm As Button = New Button
            bm.Template = FindResource("ButtonDelete")
            Grid.SetColumn(bm, 7)
            bm.VerticalAlignment = Windows.VerticalAlignment.Center
            bm.HorizontalAlignment = Windows.HorizontalAlignment.Center
            bm.Margin = New Thickness(8, 0, 0, 0)
            bm.DataContext = hd
            bm.IsEnabled = Not ReadOnlyFlg
            ' The delete button's Tag holds the row's Border so that CmdDelete_Click can remove
            ' the whole row from StcKomoku.
            bm.Tag = MB
            bm.Width = 17
            bm.Height = 16
            AddHandler bm.Click, AddressOf CmdDelete_Click
            G.Children.Add(bm)
        End If

        If idx Mod 2 = 1 Then
            MB.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#F1F7FE"))
        Else
            MB.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#FFFFFF"))
        End If

        lstI.MB = MB
        lstI.G = G

        G.Tag = lstI

        MB.Child = G

        ' With intoFlg, idx must be an existing index in StcKomoku. Without it, idx only picks the
        ' background colour.
        If intoFlg = True Then
            StcKomoku.Children.RemoveAt(idx)
            StcKomoku.Children.Insert(idx, MB)
        Else
            StcKomoku.Children.Add(MB)
        End If

    End Sub

    ''' <summary>
    ''' Opens WinDataSub for a new record. It preselects the current category, and the item when
    ''' exactly one is toggled, plus the patient when the patient filter shows a name. On OK it adds
    ''' the record to hdLst, saves, and appends a row if the record matches the current view. Any
    ''' exception ends with a generic error message.
    ''' </summary>
    Private Sub CmdInput_Click(sender As Object, e As RoutedEventArgs) Handles CmdInput.Click

        Dim WinS As WinDataSub = New WinDataSub
        Try
            WinS.Owner = Me
            WinS.gr = gr
            WinS.UI = UI
            WinS.BS = BS
            WinS.BunruiLst = BunruiLst
            WinS.KomokuLst = KomokuLst
            WinS.hdGbl = New HanyoData
            WinS.hdGbl.BunruiMeisyo = FindSelectedBunruiMeisyo()

            If WinS.hdGbl.BunruiMeisyo <> "" Then
                Dim kNm As List(Of String) = FindSelectedKomokuMeisyo()
                If kNm.Count = 1 Then
                    WinS.hdGbl.KomokuMeisyo = kNm(0)
                End If
            End If

            If RbKYes.IsChecked AndAlso tKanjya.Text <> "" Then
                WinS.tKanjya.Text = tKanjya.Text
                ' KI is read here because a name in tKanjya under RbKYes comes from KI, set either
                ' by the search or at load time.
                WinS.KaruteNo = KI.KaruteNo
            End If

            If WinS.ShowDialog = True Then

                hdLst.Add(WinS.hdGbl)
                ' The second argument of Save is a description of the change, listing chart number
                ' and item name. A failed save only shows a message; the record stays in hdLst.
                If Not Hanyo.Save(hdLst, "(保存)(カルテ番号：" & WinS.hdGbl.KaruteNo & ")(項目名：" & WinS.hdGbl.KomokuMeisyo & ")") Then
                    MessageBox.Show("保存に失敗しました")
                End If

                If HitTest(WinS.hdGbl) Then
                    ' Passing the current row count as idx makes the new row's background continue
                    ' the alternating pattern.
                    MakeListRow(WinS.hdGbl, StcKomoku.Children.Count)
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("エラーが発生し、処理を中止しました")
        End Try

    End Sub

    ''' <summary>
    ''' Locates the row through the button's parent Grid and its LstItem, then opens WinDataSub on
    ''' the row's record. Nothing is added to hdLst here; Save writes the list as it stands after
    ''' the dialog closes with OK.
    ''' </summary>
    Private Sub CmdUpdate_Click(sender As Object, e As RoutedEventArgs)
        Dim btn As Button = New Button
        btn = sender
        Dim G As Grid = btn.Parent
        Dim lstI As LstItem = G.Tag

        Dim WinS As WinDataSub = New WinDataSub
        WinS.Owner = Me
        WinS.gr = gr
        WinS.BS = BS
        WinS.UI = UI
        WinS.BunruiLst = BunruiLst
        WinS.KomokuLst = KomokuLst
        WinS.hdGbl = btn.DataContext
        WinS.tKanjya.Text = lstI.t2.Text
        WinS.KaruteNo = WinS.hdGbl.KaruteNo

        If WinS.ShowDialog = True Then

            If Not Hanyo.Save(hdLst, "(保存)(カルテ番号：" & WinS.hdGbl.KaruteNo & ")(項目名：" & WinS.hdGbl.KomokuMeisyo & ")") Then
                MessageBox.Show("保存に失敗しました")
            End If

            ' With patient filtering on, an item moved to another chart number no longer matches.
            ' It is removed from the display; it stays in hdLst, so later saves keep it. With no
            ' patient chosen the list is not filtered, so the row stays.
            If RbKYes.IsChecked AndAlso KI IsNot Nothing AndAlso KI.KaruteNo <> WinS.hdGbl.KaruteNo Then
                StcKomoku.Children.Remove(lstI.MB)
                For i As Integer = 0 To StcKomoku.Children.Count - 1
                    Dim B As Border = StcKomoku.Children(i)
                    If i Mod 2 = 1 Then
                        B.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#F1F7FE"))
                    Else
                        B.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#FFFFFF"))
                    End If
                Next
            Else
                ' Refreshes the row's text blocks from the record returned by the dialog and the
                ' patient name it shows, without rebuilding the row.
                lstI.t1.Text = WinS.hdGbl.KaruteNo
                lstI.t2.Text = WinS.tKanjya.Text
                lstI.t3.Text = WinS.hdGbl.KomokuMeisyo
                If WinS.hdGbl.Seteibi <> Nothing Then
                    lstI.t4.Text = WinS.hdGbl.Seteibi
                Else
                    lstI.t4.Text = ""
                End If
                lstI.t5.Text = WinS.hdGbl.Value
                lstI.t6.Text = WinS.hdGbl.Biko

                btn.DataContext = WinS.hdGbl
            End If
        End If

    End Sub

    ''' <summary>
    ''' After confirmation, removes the record from hdLst and its row from the display, recolours
    ''' the remaining rows, and saves. On No nothing changes.
    ''' </summary>
    Private Sub CmdDelete_Click(sender As Object, e As RoutedEventArgs)
        Dim btn As Button = New Button
        btn = sender

        Select Case MessageBox.Show("本当に削除してよろしいですか？", "", vbYesNo)
            Case vbYes
                Dim msg As String = String.Empty
                Dim hd As New HanyoData

                hd = btn.DataContext

                msg = "(削除)(カルテ番号：" & hd.KaruteNo & ")(項目名：" & hd.KomokuMeisyo & ")"

                ' hdLst and StcKomoku are both updated before saving, so a failed save leaves the
                ' record gone from memory and screen while only a message is shown.
                hdLst.Remove(btn.DataContext)
                StcKomoku.Children.Remove(btn.Tag)

                ' Removing a row shifts every later row up by one, so all backgrounds are
                ' reassigned. For example, after deleting row 1, the old row 2 becomes index 1 and
                ' turns blue.
                For i As Integer = 0 To StcKomoku.Children.Count - 1
                    Dim B As Border = StcKomoku.Children(i)
                    If i Mod 2 = 1 Then
                        B.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#F1F7FE"))
                    Else
                        B.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#FFFFFF"))
                    End If
                Next

                If Not Hanyo.Save(hdLst, msg) Then
                    MessageBox.Show("削除に失敗しました")
                End If

            Case vbNo
                Exit Sub
        End Select
    End Sub

    ''' <summary>
    ''' Returns the name of the checked category button and, through index, its position among
    ''' LstBunrui's children. When nothing is checked it returns an empty string and leaves index
    ''' unchanged. The exports use that position directly into BunruiLst.
    ''' </summary>
    Private Function FindSelectedBunruiMeisyo(Optional ByRef index As Integer = 0) As String
        For i As Integer = 0 To LstBunrui.Children.Count - 1
            If TypeOf LstBunrui.Children(i) Is RadioButton Then
                Dim btn As RadioButton = LstBunrui.Children(i)
                If btn.IsChecked = True Then
                    index = i
                    Return CType(btn.DataContext, HanyoBunrui).Meisyo
                End If
            End If
        Next
        Return String.Empty
    End Function

    ''' <summary>
    ''' LstKomoku alternates toggle buttons with dashed separator lines, so the type check skips the
    ''' lines. An empty result means no item is chosen, which the search and HitTest treat as all
    ''' items.
    ''' </summary>
    Private Function FindSelectedKomokuMeisyo() As List(Of String)
        Dim Lst As New List(Of String)
        For i As Integer = 0 To LstKomoku.Children.Count - 1
            If TypeOf LstKomoku.Children(i) Is ToggleButton Then
                Dim btn As ToggleButton = LstKomoku.Children(i)
                If btn.IsChecked = True Then
                    Lst.Add(CType(btn.DataContext, HanyoKomoku).KomokuMeisyo)
                End If
            End If
        Next
        Return Lst
    End Function

    ''' <summary>
    ''' Adds one toggle button per item of the named category, in KomokuLst order. Each is followed
    ''' by a 200-wide dashed line drawn as 2-unit dashes with 2-unit gaps.
    ''' </summary>
    Private Sub MakeKomokuList(meisyo As String)
        Dim Lst = KomokuLst.Where(Function(a) a.BunruiMeisyo = meisyo)
        Dim btn As ToggleButton
        For Each itm In Lst
            btn = New ToggleButton
            btn.FocusVisualStyle = Nothing
            btn.Height = 40
            btn.Tag = itm.KomokuMeisyo
            btn.DataContext = itm
            btn.Template = FindResource("ButtonTemplateKomoku")
            LstKomoku.Children.Add(btn)

            Dim l = New Line
            l.Stroke = New SolidColorBrush(ColorConverter.ConvertFromString("#B6B6CB"))
            l.StrokeThickness = 1
            l.X1 = 0
            l.X2 = 200
            l.Y1 = 0
            l.Y2 = 0
            Dim seg = New DoubleCollection()
            seg.Add(2)
            seg.Add(2)
            l.StrokeDashArray = seg
            LstKomoku.Children.Add(l)
        Next
    End Sub

    ''' <summary>
    ''' Exports exactly the rows currently displayed, in screen order. Each line is built from the
    ''' LstItem in the row's Grid.Tag, so the patient looked up when the row was drawn is reused.
    ''' </summary>
    Private Sub CmdExportAll_Click(sender As Object, e As RoutedEventArgs) Handles CmdExportAll.Click

        If StcKomoku.Children.Count = 0 Then
            MessageBox.Show("保存するデータがありません", "", vbOKOnly)
            Exit Sub
        End If

        Dim sf As Microsoft.Win32.SaveFileDialog = New Microsoft.Win32.SaveFileDialog()
        sf.FileName = "汎用データ.csv"
        sf.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        sf.Filter = "CSVファイル(*.csv)|*.csv"

        If sf.ShowDialog = True Then

            Dim sb As New System.Text.StringBuilder
            sb.Append(HanyoFile.CsvHeader)

            Dim idx As Integer = 0
            For Each itm In StcKomoku.Children
                Dim Bord As Border = itm
                Dim grid As Grid = Bord.Child
                Dim lstI As LstItem = grid.Tag
                Dim hd As HanyoData = lstI.hd
                Dim ki As KanjyaItem = lstI.KI
                Dim sct As Integer = 0
                ' sct starts at 0 and stays 0 if no category is checked. The currently selected
                ' category's DateFlg is applied to every line.
                Me.FindSelectedBunruiMeisyo(sct)
                sb.Append(Hanyo.CsvLine(hd, ki, BunruiLst(sct).DateFlg))
                idx += 1
            Next
            Try
                HanyoFile.WriteCsv(sf.FileName, sb.ToString)
            Catch ex As Exception
                MessageBox.Show(ex.Message.ToString)
            End Try
            MessageBox.Show(sf.FileName & "に保存しました。", "", MessageBoxButton.OK, MessageBoxImage.Information)
        End If

    End Sub

    ''' <summary>
    ''' Exports a search result directly, without drawing it, for the large-result path of
    ''' CmdSearch_Click. The window is disabled and a progress window tracks one step per record,
    ''' with the maximum set to Count+1. DoEvents lets the progress bar repaint during the loop.
    ''' </summary>
    Private Sub ExportAll2(Lst As List(Of HanyoData))

        Dim sf As Microsoft.Win32.SaveFileDialog = New Microsoft.Win32.SaveFileDialog()
        sf.FileName = "汎用データ.csv"
        sf.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        sf.Filter = "CSVファイル(*.csv)|*.csv"

        If sf.ShowDialog = True Then
            Dim sb As New System.Text.StringBuilder
            sb.Append(HanyoFile.CsvHeader)
            Me.Cursor = Cursors.Wait
            Dim Pmes As WinMater = New WinMater
            Me.IsEnabled = False
            Pmes.Owner = Me
            Pmes.PB.Maximum = Lst.Count + 1
            Pmes.Show()

            For Each hd In Lst
                ' Unlike the on-screen export, the patient is looked up here for each record,
                ' since no rows exist to hold it.
                Dim ki As KanjyaItem = gr.GetKanjya(hd.KaruteNo, True)
                Dim sct As Integer = 0
                Me.FindSelectedBunruiMeisyo(sct)
                sb.Append(Hanyo.CsvLine(hd, ki, BunruiLst(sct).DateFlg))
                Pmes.PB.Value += 1
                Pmes.DoEvents()
            Next

            Try
                HanyoFile.WriteCsv(sf.FileName, sb.ToString)
            Catch ex As Exception
                MessageBox.Show(ex.Message.ToString)
            End Try
            ' The progress window is closed and the window re-enabled after the write, whether or
            ' not it threw.
            Pmes.Close()
            Me.IsEnabled = True
            Me.Cursor = Nothing
            MessageBox.Show(sf.FileName & "に保存しました。", "", MessageBoxButton.OK, MessageBoxImage.Information)
        End If

    End Sub

    Private Sub CmdClose_Click(sender As Object, e As RoutedEventArgs) Handles CmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Per-row state kept in Grid.Tag. t1 to t6 are the text blocks of columns 0 to 5, and MB is
    ''' the row's Border as held in StcKomoku.
    ''' </summary>
    Private Class LstItem
        Public hd As HanyoData
        Public KI As KanjyaItem
        Public MB As Border
        Public G As Grid
        Public t1 As TextBlock
        Public t2 As TextBlock
        Public t3 As TextBlock
        Public t4 As TextBlock
        Public t5 As TextBlock
        Public t6 As TextBlock
    End Class

End Class
