' Searches per-day log files for recorded exam entries within a date range, shows the chosen
' entries as rows in a WPF stack panel, and exports them as CSV. CmdSearch_Click reads the
' tab-delimited logs into LstItem records and filters them by the type checkboxes. It can keep
' only the newest entry per KaruteNo and type, then either writes a CSV directly (over 500 hits)
' or builds one Grid row per entry. Each row's Border carries its LstItem in Tag, which
' CmdExportAll_Click reads back, and the row buttons carry it too so B1_Click and B2_Click can
' edit the KanjyaItem or launch the matching program. KanjyaItem records come from gr.GetKanjya
' and are cached per KaruteNo for the length of one search.
Imports BaseSetting
Imports Microsoft.Win32
Imports System.IO
Imports System.Text
Public Class WinKensaList
    ''' <summary>
    ''' Property initializers run in declaration order, so gr exists before BS reads gr.BS and
    ''' before UI is built from both; putting these three lines in another order would dereference
    ''' an unset gr.
    ''' </summary>
    Public Property gr As GlobalRegistry = New GlobalRegistry(False, True, False, False)
    Public Property BS As BaseSettingInfo = gr.BS
    Public Property UI As UIHelper = New UIHelper(gr, BS)

    ''' <summary>
    ''' One matching log entry. Mode is 1 to 4, taken from the log's type field. QNo is set only for
    ''' mode 4, and PJ only for mode 1 rows in the on-screen list. DrTB and DHTB keep the row's text
    ''' blocks so B1_Click can update them after an edit.
    ''' </summary>
    Private Class LstItem
        Public Property KaruteNo As String
        Public Property KI As KanjyaItem
        Public Property Mode As Integer
        Public Property QNo As String
        Public Property PJ As PocketItem
        Public Property AIHantei As Integer
        Public Property Kensabi As DateTime
        Public Property DrTB As TextBlock
        Public Property DHTB As TextBlock
    End Class

    Private RowIndex As Long = -1
    ''' <summary>
    ''' Folder of the running executable, set in New; B2_Click resolves the helper programs against
    ''' it.
    ''' </summary>
    Private AppPath As String
    Public Sub New()

        InitializeComponent()

        ' Only the font setup is guarded; any failure (missing registry key, unreadable value, bad
        ' path) is swallowed and the GlobalFont resource keeps whatever value it already had, so
        ' the window still opens.
        Try
            Dim pt As String = IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
            Dim _fonts As New List(Of String)
            Using rkey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Cyvinex\DE")
                If rkey IsNot Nothing Then

                    ' The GAIJI value must name an existing file whose name is exactly EUDC.TTE (a
                    ' case-sensitive comparison) before the fallback font is added; otherwise
                    ' nothing changes.
                    Dim EU As String = rkey.GetValue("GAIJI", "")
                    If EU <> "" Then
                        If IO.File.Exists(EU) Then
                            '外字ファイルが存在する
                            If IO.Path.GetFileName(EU) = "EUDC.TTE" Then

                                ' Builds WPF's folder/#family form, e.g. a file in C:\Fonts gives
                                ' C:/Fonts/#EUDC, naming the EUDC family in that folder; joined
                                ' with a comma, it becomes a fallback used for characters the
                                ' first family lacks.
                                Dim gaijifolder As String = IO.Path.Combine(IO.Path.GetDirectoryName(EU), "#EUDC")
                                gaijifolder = gaijifolder.Replace("\", "/")
                                _fonts.Add("Meiryo")
                                _fonts.Add(gaijifolder)
                                Me.Resources("GlobalFont") = New FontFamily(String.Join(",", _fonts.ToArray))

                            End If
                        End If
                    End If

                End If


            End Using

        Catch ex As Exception

        End Try

        ' Used by B2_Click to find the helper executables next to this program.
        AppPath = IO.Path.GetDirectoryName(Process.GetCurrentProcess.MainModule.FileName)
        ' Default range is today and the seven days before it, eight days in all, because
        ' CmdSearch_Click includes both end dates.
        tDate2.Text = Today.ToString("yyyy/MM/dd")
        tDate1.Text = Today.AddDays(-7).ToString("yyyy/MM/dd")

    End Sub

    ''' <summary>
    ''' Seeds the picker with the typed start date when it parses, otherwise today, and writes back
    ''' a yyyy/MM/dd value only when the picker returns True.
    ''' </summary>
    Private Sub CmdCal1_Click(sender As Object, e As RoutedEventArgs) Handles CmdCal1.Click
        UI.Owner = Me
        If IsDate(tDate1.Text) Then
            UI.SelectedDate = tDate1.Text
        Else
            UI.SelectedDate = Today
        End If
        Dim r As Boolean = UI.ShowCalendar
        If r Then
            ' Start dates earlier than the fixed cutoff are refused and the box keeps its previous
            ' text; the end-date picker below has no such check.
            If UI.SelectedDate < CDate("2021/2/1") Then
                MessageBox.Show("2021/2/1以前の日付は指定できません")
                Exit Sub
            End If
            tDate1.Text = UI.SelectedDate.ToString("yyyy/MM/dd")
        End If
    End Sub

    ''' <summary>
    ''' Same flow as CmdCal1_Click, for the end date.
    ''' </summary>
    Private Sub CmdCal2_Click(sender As Object, e As RoutedEventArgs) Handles CmdCal2.Click
        UI.Owner = Me
        If IsDate(tDate2.Text) Then
            UI.SelectedDate = tDate2.Text
        Else
            UI.SelectedDate = Today
        End If
        Dim r As Boolean = UI.ShowCalendar
        If r Then
            tDate2.Text = UI.SelectedDate.ToString("yyyy/MM/dd")
        End If
    End Sub


    Private Sub WinKensaList_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded


    End Sub

    ''' <summary>
    ''' Both date boxes are parsed with CDate, so they must hold valid dates. The method scans one
    ''' LOG subfolder per day, collects matching entries, optionally reduces them to the newest per
    ''' KaruteNo and Mode, then either exports or renders them.
    ''' </summary>
    Private Sub CmdSearch_Click(sender As Object, e As RoutedEventArgs) Handles CmdSearch.Click

        Dim dlist As New List(Of LstItem)
        Dim dlist2 As New List(Of LstItem)
        Dim ld As DateTime = CDate(tDate1.Text)
        Dim hd As DateTime = CDate(tDate2.Text)

        ' The list is cleared before scanning, so a search that ends in a direct export or a
        ' refusal leaves it empty.
        StcMainList.Children.Clear()

        ' Per-search cache of KanjyaItem by KaruteNo, so gr.GetKanjya runs once per KaruteNo even
        ' when it appears in many rows.
        Dim dic As New Dictionary(Of String, KanjyaItem)
        While ld <= hd
            ' Layout is base\LOG\yyyyMMdd with files named *_yyyyMMdd.txt. Missing day folders are
            ' skipped, and an end date before the start date yields no rows at all.
            Dim di As IO.DirectoryInfo = New IO.DirectoryInfo(IO.Path.Combine(gr.GetBaseFolder, "LOG", ld.ToString("yyyyMMdd")))
            If di.Exists Then
                For Each fi As IO.FileInfo In di.GetFiles("*_" & ld.ToString("yyyyMMdd") & ".txt")
                    Using M As FileIO.TextFieldParser = New FileIO.TextFieldParser(fi.FullName)
                        M.TextFieldType = FileIO.FieldType.Delimited
                        M.SetDelimiters(vbTab)
                        Dim fields As String()
                        While Not M.EndOfData
                            fields = M.ReadFields
                            Try

                                ' Fields used: 1 is the type, 2 the KaruteNo, 5 must be "1", 6 the
                                ' exam date, 7 the quotation number. A type outside the listed
                                ' names leaves hit False and drops the row. An unparseable date,
                                ' or a quotation row with fewer than eight fields, throws and is
                                ' skipped by the Catch.
                                If fields.Length > 5 AndAlso fields(5) = "1" Then
                                    Dim I As New LstItem
                                    Dim hit As Boolean = False
                                    Select Case fields(1)
                                        ' Both spellings of each type map to the same Mode, so
                                        ' entries from either source group and dedupe together.
                                        Case "Pocket", "TPMobile - Pocket"
                                            I.Mode = 1
                                            hit = ChkPocket.IsChecked
                                        Case "Plaque", "TPMobile - Plaque"
                                            I.Mode = 2
                                            hit = ChkPlaque.IsChecked
                                        Case "Kokujyoho"
                                            I.Mode = 3
                                            hit = ChkKoku.IsChecked
                                        Case "Quotation"
                                            I.Mode = 4
                                            hit = ChkQ.IsChecked
                                            I.QNo = fields(7)
                                    End Select
                                    If hit Then
                                        I.Kensabi = CDate(fields(6))
                                        I.KaruteNo = fields(2)
                                        dlist2.Add(I)
                                    End If
                                End If
                            Catch ex As Exception

                            End Try
                        End While
                    End Using
                Next
            End If
            ld = ld.AddDays(1)
        End While

        ' Sorting by KaruteNo, Mode, then date descending puts each KaruteNo/Mode group's latest
        ' entry first, and p1 keeps only that one. Two pocket entries a week apart for one
        ' KaruteNo leave just the later one. Quotations are grouped by Mode as well, so one
        ' quotation per KaruteNo survives: the lowest QNo on the latest date.
        If ChkNew.IsChecked Then
            Dim p1 As String = ""
            For Each T In dlist2.OrderBy(Function(c) c.KaruteNo).ThenBy(Function(c) c.Mode).ThenByDescending(Function(c) c.Kensabi).ThenBy(Function(c) c.QNo).Distinct
                ' Key is KaruteNo followed by the one-digit Mode, so "00123" with Mode 1 gives
                ' "001231"; since Mode is always a single digit here, different groups cannot
                ' share a key.
                Dim p2 As String = T.KaruteNo & T.Mode.ToString
                If p1 <> p2 Then
                    p1 = p2
                    dlist.Add(T)
                End If
            Next
            ' Display order: newest exam date first, then KaruteNo, Mode and QNo.
            dlist = dlist.OrderByDescending(Function(c) c.Kensabi).ThenBy(Function(c) c.KaruteNo).ThenBy(Function(c) c.Mode).ThenBy(Function(c) c.QNo).ToList
        Else
            dlist = dlist2.OrderByDescending(Function(c) c.Kensabi).ThenBy(Function(c) c.KaruteNo).ThenBy(Function(c) c.Mode).ThenBy(Function(c) c.QNo).Distinct.ToList
        End If

        ' Over 500 hits the rows are not drawn. The user may export them straight to CSV or is
        ' told to narrow the search; choosing export and then cancelling the save dialog ends with
        ' an empty list.
        If dlist.Count > 500 Then
            If MessageBox.Show("検索結果が" & dlist.Count & "です。直接エクスポートしますか", "確認", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then

                Dim f As SaveFileDialog = New SaveFileDialog()
                f.FileName = "履歴一覧.csv"
                f.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                f.Filter = "CSVファイル(*.csv)|*.csv"
                Dim r As Boolean? = f.ShowDialog()
                If r Then
                    'CSVに書き込むStringBuilderの作成
                    Dim sb As New System.Text.StringBuilder

                    'ヘッダ行の作成
                    sb.Append("日付,項目,カルテ番号,名前,担当医,担当衛生士,判定,判定日" & vbNewLine)

                    'データ行の作成
                    For Each L In dlist
                        ' Fills KI from the per-search cache, the same way the display path below
                        ' does.
                        If dic.ContainsKey(L.KaruteNo) Then
                            L.KI = dic(L.KaruteNo)
                        Else
                            L.KI = gr.GetKanjya(L.KaruteNo, True)
                            dic.Add(L.KaruteNo, L.KI)
                        End If

                        ' Every field is wrapped in double quotes. The judgment and judgment-date
                        ' columns are filled only for mode 1 and come from the KanjyaItem
                        ' (PHantei, PHanteibi), not from the log entry, so every pocket row of one
                        ' KaruteNo shows the same pair.
                        sb.Append("""" & L.Kensabi.ToString("yyyy/MM/dd") & """")
                        sb.Append(",")
                        Select Case L.Mode
                            Case 1
                                sb.Append("""ポケット""")
                            Case 2
                                sb.Append("""プラーク""")
                            Case 3
                                sb.Append("""口腔内情報""")
                            Case 4
                                sb.Append("""見積書""")
                        End Select

                        sb.Append(",")
                        sb.Append("""" & L.KI.KaruteNo & """")
                        sb.Append(",")
                        sb.Append("""" & L.KI.KanjyaMei & """")
                        sb.Append(",")
                        sb.Append("""" & L.KI.TantoIshi & """")
                        sb.Append(",")
                        sb.Append("""" & L.KI.TantoEiseishi & """")
                        sb.Append(",")
                        If L.Mode = 1 Then
                            ' PHantei 1 to 6 map to six colour names; 0 or any other value leaves
                            ' the field empty, but the following comma is still written, so every
                            ' row keeps eight columns.
                            Select Case L.KI.PHantei
                                Case 1
                                    sb.Append("""白""")
                                Case 2
                                    sb.Append("""青""")
                                Case 3
                                    sb.Append("""緑""")
                                Case 4
                                    sb.Append("""黄""")
                                Case 5
                                    sb.Append("""オレンジ""")
                                Case 6
                                    sb.Append("""赤""")
                            End Select
                        End If

                        sb.Append(",")
                        If L.Mode = 1 Then
                            sb.Append("""" & L.KI.PHanteibi.ToString("yyyy/MM/dd") & """")
                        End If

                        sb.Append(vbNewLine)


                    Next

                    'StringBuilderのデータを書き込む
                    Try
                        ' Overwrites any existing file using code page 932. WriteLine adds one
                        ' more line break after the last row, which already ends with vbNewLine.
                        Using w As StreamWriter = New StreamWriter(f.FileName, False, Encoding.GetEncoding(932))
                            'すべてのCSVデータをファイルに書き込む
                            w.WriteLine(sb.ToString)
                            '閉じる
                            w.Flush()
                            w.Close()
                        End Using
                    Catch ex As Exception
                        MessageBox.Show(ex.Message.ToString)
                    End Try
                    MessageBox.Show(f.FileName & "に保存しました。", "", MessageBoxButton.OK, MessageBoxImage.Information)
                    Exit Sub
                End If
            Else
                MessageBox.Show("検索条件を絞ってください", "確認", MessageBoxButton.OK)
                Exit Sub
            End If
        Else

            ' Counts rendered rows so odd rows get the light blue background and even rows white.
            Dim iro As Integer = 0
            For Each L In dlist
                If L.Mode = 1 Then
                    ' Mode 1 rows load that exam's PocketItem from the KaruteNo's Clinical folder,
                    ' file POCKET plus the exam date as yyyyMMdd plus .xml. When the load yields
                    ' Nothing, the column 6 button is left out.
                    L.PJ = CType(GlobalRegistry.NXmlClass.LoadXmlClass(IO.Path.Combine(gr.GetPatientFolder(L.KaruteNo), "Clinical", "POCKET" & L.Kensabi.ToString("yyyyMMdd") & ".xml"), GetType(PocketItem)), PocketItem)
                End If
                If dic.ContainsKey(L.KaruteNo) Then
                    L.KI = dic(L.KaruteNo)
                Else
                    L.KI = gr.GetKanjya(L.KaruteNo, True)
                    dic.Add(L.KaruteNo, L.KI)
                End If

                Dim g As New Grid
                g.Height = 40

                ' Ten columns; columns 0 to 8 each get a 1-pixel line aligned to their right edge
                ' as a divider, column 9 has none.
                For i As Integer = 0 To 9
                    g.ColumnDefinitions.Add(New ColumnDefinition())
                    If i <> 9 Then
                        Dim Boxh1 As New Line
                        Boxh1.X1 = 0
                        Boxh1.X2 = 0
                        Boxh1.Y1 = 0
                        Boxh1.Y2 = g.Height

                        Boxh1.HorizontalAlignment = HorizontalAlignment.Right

                        Boxh1.Stroke = New SolidColorBrush(ColorConverter.ConvertFromString("#B6B6CB"))
                        Boxh1.StrokeThickness = 1
                        Grid.SetColumn(Boxh1, i)
                        g.Children.Add(Boxh1)
                    End If
                Next

                Dim bd As New Border
                bd.BorderBrush = New SolidColorBrush(ColorConverter.ConvertFromString("#B6B6CB"))
                bd.BorderThickness = New System.Windows.Thickness(0, 0, 0, 1)

                ' Fixed widths total 930 pixels (3×120 + 3×140 + 3×50); the star-sized column 9
                ' takes whatever width remains.
                g.ColumnDefinitions(0).Width = New GridLength(120, GridUnitType.Pixel)
                g.ColumnDefinitions(1).Width = New GridLength(120, GridUnitType.Pixel)
                g.ColumnDefinitions(2).Width = New GridLength(120, GridUnitType.Pixel)
                g.ColumnDefinitions(3).Width = New GridLength(140, GridUnitType.Pixel)
                g.ColumnDefinitions(4).Width = New GridLength(140, GridUnitType.Pixel)
                g.ColumnDefinitions(5).Width = New GridLength(140, GridUnitType.Pixel)
                g.ColumnDefinitions(6).Width = New GridLength(50, GridUnitType.Pixel)
                g.ColumnDefinitions(7).Width = New GridLength(50, GridUnitType.Pixel)
                g.ColumnDefinitions(8).Width = New GridLength(50, GridUnitType.Pixel)
                g.ColumnDefinitions(9).Width = New GridLength(1, GridUnitType.Star)

                If iro Mod 2 = 1 Then
                    bd.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#F1F7FE"))
                Else
                    bd.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#FFFFFF"))
                End If

                ' Columns 0 to 6 each get a TextBlock; the one in column 6 stays empty, and the
                ' pocket button is added beside it in the same cell.
                For i As Integer = 0 To 6
                    Dim t As New TextBlock
                    t.VerticalAlignment = VerticalAlignment.Center
                    t.FontFamily = CType(FindResource("GlobalFont"), FontFamily)
                    t.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString("#333333"))
                    t.FontSize = 14
                    t.TextAlignment = TextAlignment.Left
                    t.Margin = New Thickness(8, 0, 0, 0)
                    Grid.SetColumn(t, i)
                    Select Case i
                        Case 0
                            t.Text = L.Kensabi.ToString("yyyy/MM/dd")
                            t.HorizontalAlignment = HorizontalAlignment.Center
                        Case 1
                            Select Case L.Mode
                                Case 1
                                    t.Text = "ポケット"
                                Case 2
                                    t.Text = "プラーク"
                                Case 3
                                    t.Text = "口腔内情報"
                                Case 4
                                    t.Text = "見積書"
                            End Select
                            t.HorizontalAlignment = HorizontalAlignment.Left
                        Case 2
                            t.Text = L.KI.KaruteNo
                            t.HorizontalAlignment = HorizontalAlignment.Left
                        Case 3
                            t.Text = L.KI.KanjyaMei
                            t.HorizontalAlignment = HorizontalAlignment.Left
                        Case 4
                            t.Text = L.KI.TantoIshi
                            t.HorizontalAlignment = HorizontalAlignment.Left
                            ' Kept so B1_Click can rewrite the doctor and hygienist cells without
                            ' rebuilding the row.
                            L.DrTB = t
                        Case 5
                            t.Text = L.KI.TantoEiseishi
                            t.HorizontalAlignment = HorizontalAlignment.Left
                            L.DHTB = t
                        Case 6
                            If L.Mode = 1 AndAlso L.PJ IsNot Nothing Then
                                Dim b6 As New Button
                                b6.Template = CType(FindResource("ShisyuTemplate"), ControlTemplate)
                                Grid.SetColumn(b6, 6)
                                b6.Margin = New Thickness(0, 0, 0, 0)
                                b6.Tag = L
                                b6.VerticalAlignment = VerticalAlignment.Center
                                b6.HorizontalAlignment = HorizontalAlignment.Center
                                b6.Width = 30
                                b6.Height = 30
                                ' Colour comes from the exam's own PocketItem. BS.PocketHanteiBui
                                ' selects the Count6/PI6/Count4/PI4 set, otherwise the ha set is
                                ' used. Any Count6 gives red when PI6 ≥ 30, else orange. Otherwise
                                ' any Count4 gives yellow when PI4 ≥ 30, else green, and blue when
                                ' both counts are zero. E.g. Count6 0, Count4 3, PI4 45 gives
                                ' yellow.
                                If BS.PocketHanteiBui Then
                                    If L.PJ.Count6 > 0 Then
                                        If L.PJ.PI6 >= 30 Then
                                            b6.Background = New SolidColorBrush(Colors.Red)
                                        Else
                                            b6.Background = New SolidColorBrush(Colors.Orange)
                                        End If
                                    Else
                                        If L.PJ.Count4 > 0 Then
                                            If L.PJ.PI4 >= 30 Then
                                                b6.Background = New SolidColorBrush(Colors.Yellow)
                                            Else
                                                b6.Background = New SolidColorBrush(Colors.Green)
                                            End If
                                        Else
                                            b6.Background = New SolidColorBrush(Colors.Blue)
                                        End If
                                    End If
                                Else

                                    If L.PJ.Count6ha > 0 Then
                                        If L.PJ.PI6ha >= 30 Then
                                            b6.Background = New SolidColorBrush(Colors.Red)
                                        Else
                                            b6.Background = New SolidColorBrush(Colors.Orange)
                                        End If
                                    Else
                                        If L.PJ.Count4ha > 0 Then
                                            If L.PJ.PI4ha >= 30 Then
                                                b6.Background = New SolidColorBrush(Colors.Yellow)
                                            Else
                                                b6.Background = New SolidColorBrush(Colors.Green)
                                            End If
                                        Else
                                            b6.Background = New SolidColorBrush(Colors.Blue)
                                        End If
                                    End If

                                End If

                                g.Children.Add(b6)
                            End If

                    End Select
                    g.Children.Add(t)
                Next

                ' Column 7 shows the KanjyaItem's current PHantei: 0 and 1 white, 2 to 6 blue,
                ' green, yellow, orange, red; other values keep the template's default. The
                ' LstItem goes in Tag for B1_Click.
                If L.Mode = 1 Then
                    Dim b7 As New Button
                    b7.Template = CType(FindResource("ShisyuTemplate"), ControlTemplate)
                    Grid.SetColumn(b7, 7)
                    b7.Margin = New Thickness(0, 0, 0, 0)
                    b7.Tag = L
                    b7.VerticalAlignment = VerticalAlignment.Center
                    b7.HorizontalAlignment = HorizontalAlignment.Center
                    b7.Width = 30
                    b7.Height = 30
                    Select Case L.KI.PHantei
                        Case 0
                            b7.Background = New SolidColorBrush(Colors.White)
                        Case 1
                            b7.Background = New SolidColorBrush(Colors.White)
                        Case 2
                            b7.Background = New SolidColorBrush(Colors.Blue)
                        Case 3
                            b7.Background = New SolidColorBrush(Colors.Green)
                        Case 4
                            b7.Background = New SolidColorBrush(Colors.Yellow)
                        Case 5
                            b7.Background = New SolidColorBrush(Colors.Orange)
                        Case 6
                            b7.Background = New SolidColorBrush(Colors.Red)
                    End Select
                    g.Children.Add(b7)
                    AddHandler b7.Click, AddressOf B1_Click
                End If

                ' Launch button; B2_Click reads the LstItem from DataContext, not Tag.
                Dim b8 As New Button
                Grid.SetColumn(b8, 8)

                b8.Tag = "起動"
                b8.Width = 46
                b8.Height = 24
                b8.Template = CType(FindResource("ButtonTemplateKido"), ControlTemplate)
                b8.VerticalAlignment = VerticalAlignment.Center
                b8.HorizontalAlignment = HorizontalAlignment.Center
                b8.DataContext = L
                AddHandler b8.Click, AddressOf B2_Click
                g.Children.Add(b8)

                If iro Mod 2 = 1 Then
                    bd.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#F1F7FE"))
                Else
                    bd.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#FFFFFF"))
                End If
                bd.Child = g
                ' CmdExportAll_Click reads this Tag back to rebuild the CSV from the displayed
                ' rows.
                bd.Tag = L
                StcMainList.Children.Add(bd)
                iro += 1
            Next
        End If
    End Sub

    ''' <summary>
    ''' Exports exactly the rows on screen, in display order, with the same columns as the direct
    ''' export in CmdSearch_Click. Each child of StcMainList is cast to Border, which matches what
    ''' CmdSearch_Click adds.
    ''' </summary>
    Private Sub CmdExportAll_Click(sender As Object, e As RoutedEventArgs) Handles CmdExportAll.Click
        If StcMainList.Children.Count = 0 Then
            MessageBox.Show("保存するデータがありません", "", MessageBoxButton.OK)
            Exit Sub
        End If
        Dim f As SaveFileDialog = New SaveFileDialog()
        f.FileName = "履歴一覧.csv"
        f.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        f.Filter = "CSVファイル(*.csv)|*.csv"
        Dim r As Boolean? = f.ShowDialog()
        If r Then
            'CSVに書き込むStringBuilderの作成
            Dim sb As New System.Text.StringBuilder

            'ヘッダ行の作成
            sb.Append("日付,項目,カルテ番号,名前,担当医,担当衛生士,判定,判定日" & vbNewLine)

            'データ行の作成
            For Each rowBorder As Border In StcMainList.Children
                ' KI here is the KanjyaItem cached when the search built the row.
                Dim L As LstItem = CType(rowBorder.Tag, LstItem)
                sb.Append("""" & L.Kensabi.ToString("yyyy/MM/dd") & """")
                sb.Append(",")
                Select Case L.Mode
                    Case 1
                        sb.Append("""ポケット""")
                    Case 2
                        sb.Append("""プラーク""")
                    Case 3
                        sb.Append("""口腔内情報""")
                    Case 4
                        sb.Append("""見積書""")
                End Select
                sb.Append(",")
                sb.Append("""" & L.KI.KaruteNo & """")
                sb.Append(",")
                sb.Append("""" & L.KI.KanjyaMei & """")
                sb.Append(",")
                sb.Append("""" & L.KI.TantoIshi & """")
                sb.Append(",")
                sb.Append("""" & L.KI.TantoEiseishi & """")
                sb.Append(",")
                If L.Mode = 1 Then
                    Select Case L.KI.PHantei
                        Case 1
                            sb.Append("""白""")
                        Case 2
                            sb.Append("""青""")
                        Case 3
                            sb.Append("""緑""")
                        Case 4
                            sb.Append("""黄""")
                        Case 5
                            sb.Append("""オレンジ""")
                        Case 6
                            sb.Append("""赤""")
                    End Select
                End If

                sb.Append(",")
                If L.Mode = 1 Then
                    sb.Append("""" & L.KI.PHanteibi.ToString("yyyy/MM/dd") & """")
                End If

                sb.Append(vbNewLine)


            Next

            'StringBuilderのデータを書き込む
            Try
                ' Same encoding and overwrite behaviour as the direct export.
                Using w As StreamWriter = New StreamWriter(f.FileName, False, Encoding.GetEncoding(932))
                    'すべてのCSVデータをファイルに書き込む
                    w.WriteLine(sb.ToString)
                    '閉じる
                    w.Flush()
                    w.Close()
                End Using
            Catch ex As Exception
                MessageBox.Show(ex.Message.ToString)
            End Try
            MessageBox.Show(f.FileName & "に保存しました。", "", MessageBoxButton.OK, MessageBoxImage.Information)
        End If


    End Sub
    Private Sub CmdClose_Click(sender As Object, e As RoutedEventArgs) Handles CmdClose.Click
        Close()
    End Sub

    ''' <summary>
    ''' Reloads the KanjyaItem by KaruteNo, opens WinKanjya modally over this window, and on True
    ''' refreshes the clicked button's colour and this row's doctor and hygienist text. Other rows
    ''' with the same KaruteNo are not touched.
    ''' </summary>
    Private Sub B1_Click(sender As Object, e As RoutedEventArgs)
        Dim w As New WinKanjya

        Dim b As Button = CType(sender, Button)
        Dim cc As LstItem = b.Tag
        Dim k As KanjyaItem = gr.GetKanjya(cc.KI.KaruteNo, False)
        w.KI = k
        w.WindowStartupLocation = WindowStartupLocation.CenterOwner
        w.Owner = Me
        w.WindowMode = True

        Dim r As Boolean? = w.ShowDialog
        If r Then
            k = w.KI
            ' Same PHantei-to-colour mapping as column 7 in CmdSearch_Click; the two must stay in
            ' step.
            Select Case k.PHantei
                Case 0
                    b.Background = New SolidColorBrush(Colors.White)
                Case 1
                    b.Background = New SolidColorBrush(Colors.White)
                Case 2
                    b.Background = New SolidColorBrush(Colors.Blue)
                Case 3
                    b.Background = New SolidColorBrush(Colors.Green)
                Case 4
                    b.Background = New SolidColorBrush(Colors.Yellow)
                Case 5
                    b.Background = New SolidColorBrush(Colors.Orange)
                Case 6
                    b.Background = New SolidColorBrush(Colors.Red)
            End Select
            cc.DrTB.Text = k.TantoIshi
            cc.DHTB.Text = k.TantoEiseishi
        End If


    End Sub
    ''' <summary>
    ''' Starts the program for the row's Mode, resolved from AppPath through NFil.GetFullPath. Modes
    ''' 1 to 3 pass "/c", the KaruteNo, "/d" and the exam date as yyyy/MM/dd; mode 4 passes "/i" and
    ''' QNo instead of the date. E.g. a pocket row for 00123 starts Pocket.exe with "/c 00123 /d "
    ''' plus the date.
    ''' </summary>
    Private Sub B2_Click(sender As Object, e As RoutedEventArgs)
        Dim l As LstItem = CType(sender, Button).DataContext
        Select Case l.Mode
            Case 1
                Process.Start(NFil.GetFullPath(AppPath, "Pocket.exe"), "/c " & l.KaruteNo & " /d " & l.Kensabi.ToString("yyyy/MM/dd"))
            Case 2
                Process.Start(NFil.GetFullPath(AppPath, "Plaque.exe"), "/c " & l.KaruteNo & " /d " & l.Kensabi.ToString("yyyy/MM/dd"))
            Case 3
                Process.Start(NFil.GetFullPath(AppPath, "KokuJyoho.exe"), "/c " & l.KaruteNo & " /d " & l.Kensabi.ToString("yyyy/MM/dd"))
            Case 4
                Process.Start(NFil.GetFullPath(AppPath, "Quotation.exe"), "/c " & l.KaruteNo & " /i " & l.QNo)
        End Select
    End Sub

End Class
