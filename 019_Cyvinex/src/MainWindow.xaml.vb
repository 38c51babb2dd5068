' Lets the user view and edit one patient's dated risk-management record, draw it as a chart, and
' save, delete or print it. The constructor reads command-line switches, loads the patient, the
' required master list and the optional note presets, then opens the record for the target date or
' starts a blank one. OpenData pours the record into the Lst rows, fills linked rows from the
' newest plaque, pocket and diagnosis files dated on or before the record, and calls SetData to
' draw the chart. DataSave rebuilds a record from the rows, writes Clinical\RC<yyyyMMdd>.xml, and
' writes a chart JPEG plus an index XML under CP. DataChange and NotSave decide, through
' CheckAndSave, whether to prompt before any switch of record, print or close.
Imports System.Windows
Imports System.Linq
Imports System.Windows.Shapes
Imports System.Net.Mail
Imports System.IO.File
Imports Microsoft.Win32
Imports System.Windows.Documents
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Imaging
Imports System.ComponentModel
Imports Leadtools.Codecs
Imports Leadtools.ImageProcessing

Public Class MainWindow
    ''' <summary>
    ''' Patient record looked up from KNo in the constructor; startup exits when its KanjyaMei is
    ''' empty.
    ''' </summary>
    Private KI As KanjyaItem
    ''' <summary>
    ''' Master definition from Master\RCMaster.xml; in OpenData, row i takes its definition from
    ''' RM.Items(i) when the master has that many items.
    ''' </summary>
    Private RM As RCMaster
    ''' <summary>
    ''' Every RC*.xml record that loaded from the patient's Clinical folder, rebuilt by MakeList
    ''' after each save and delete.
    ''' </summary>
    Private RL As New List(Of RCItem)
    ''' <summary>
    ''' Record currently on screen, either taken from RL or built by NewData; after a successful
    ''' save DataSave replaces it with the copy it wrote.
    ''' </summary>
    Private RD As RCItem
    ''' <summary>
    ''' Dates of the records in RL, newest first; used as the calendar's marked dates, the date-pick
    ''' dialog's choices and the duplicate check in CmdDateChange.
    ''' </summary>
    Private KL As New List(Of Date)
    Private WinOpe As WindowOperation
    ''' <summary>
    ''' Set by edits and cleared after a successful save and at the end of OpenData; CheckAndSave
    ''' only prompts while it is True.
    ''' </summary>
    Public DataChange As Boolean = False
    ''' <summary>
    ''' Kept True while OpenData fills rows from the record and linked files, and lowered before the
    ''' age row is filled.
    ''' </summary>
    Public NotAction As Boolean = False
    Private UI As New UIHelper(GR, BS)
    ''' <summary>
    ''' Zero Date means no pending date move; CmdDateChange sets it to the record's previous date so
    ''' DataSave can delete the files saved under that date.
    ''' </summary>
    Private OldDate As Date
    Private BikoM As List(Of BikoMasterItem)
    ''' <summary>
    ''' Patient key from the -c switch; startup stops if none is given.
    ''' </summary>
    Private KNo As String = ""
    Private PlusMode As Boolean = False
    ''' <summary>
    ''' True when OpenData had to place an item whose name is in no master row; such a record cannot
    ''' be saved, and CheckAndSave lets the user leave it without a prompt.
    ''' </summary>
    Private NotSave As Boolean = False
    ''' <summary>
    ''' Set by -a: OpenData writes the chart image and ends the process instead of showing the
    ''' window.
    ''' </summary>
    Private MakePictureMode As Boolean = False

    ''' <summary>
    ''' Paths of CP index XMLs written in this session; on close each is passed as a /x argument.
    ''' </summary>
    Public sXInfo As New List(Of String)
    ''' <summary>
    ''' TpNewFlg is set whenever an index XML is written; TpAllNewFlg is set by a delete or by a
    ''' save that moved a date, and makes the close handler pass only /r /k without any /x paths.
    ''' </summary>
    Public TpNewFlg As Boolean = False
    Private TpAllNewFlg As Boolean = False
    ''' <summary>
    ''' Rebuilds RL from every Clinical\RC*.xml that loads (null results are skipped) and KL from
    ''' those records in descending date order; if the folder is missing both end up empty.
    ''' </summary>
    Public Sub MakeList()
        Dim CP As New IO.DirectoryInfo(IO.Path.Combine(GR.GetPatientFolder(KNo), "Clinical"))
        RL.Clear()
        If CP.Exists Then
            For Each fl In CP.GetFiles("RC*.xml")
                Dim PI = CType(GR.NXmlClass.LoadXmlClass(fl.FullName, GetType(RCItem)), RCItem)
                If Not PI Is Nothing Then
                    RL.Add(PI)
                End If
            Next
        End If
        KL.Clear()
        For Each pi In From c In RL Order By c.Kensabi Descending
            KL.Add(pi.Kensabi)
        Next
    End Sub

    Public Sub New()
        ' この呼び出しは、デザイナーで必要です。
        InitializeComponent()
        '　ウィンドウ位置の設定
        WinOpe = New WindowOperation(Me, "RC")
        '//ListにWindowHandleを教える。
        Lst.MWindow = Me
        ' Startup exits with a message when settings are missing, when the license check fails,
        ' when no patient is given, when the patient is unknown, or when the master file is
        ' absent.
        If BS Is Nothing Then
            MessageBox.Show("初期設定を読めませんでした。" & vbNewLine & "初期設定が終わっていないかデータフォルダにアクセスできません")
            Environment.Exit(0)
        End If

        If Not GR.CheckLicense(Nothing) Then
            MessageBox.Show("ライセンス登録を行ってください")
            Environment.Exit(0)
        End If

        '****Leadtoolsライセンス********
        Leadtools.RasterSupport.SetLicense(NFil.GetFullPath(IO.Path.GetDirectoryName(System.Diagnostics.Process.GetCurrentProcess.MainModule.FileName), "lead.lic"), "YOUR_LEADTOOLS_DEVELOPER_KEY")

        ' Left at Date's zero value unless -d is given, and replaced by Today below.
        Dim TargetDate As Date
        Dim ss As String()

        ' Argument 0 is the program path, so parsing starts at 1; switches are lowercased, so -C
        ' and /c both work. A switch that takes a value reads the next argument, which is then
        ' visited itself and matches no case, so "-c 123 -p" gives KNo "123" and PlusMode True.
        ' CDate throws if the value after -d is not a date.
        ss = Environment.GetCommandLineArgs()
        If ss.Length > 1 Then
            Dim i As Integer
            Dim c As String
            For i = 1 To ss.Length - 1
                c = StrConv(ss(i), VbStrConv.Lowercase)
                Select Case c
                    Case "-c", "/c"
                        If ss.Length > i + 1 Then
                            KNo = ss(i + 1)
                        End If
                    Case "-d", "/d"
                        If ss.Length > i + 1 Then
                            TargetDate = CDate(ss(i + 1))
                        End If
                    Case "-i", "/i"
                        If ss.Length > i + 1 Then
                            Dim NyuryokuWindow As String = ss(i + 1)
                        End If
                    Case "-p", "/p"
                        PlusMode = True
                    Case "-a", "/a"
                        MakePictureMode = True
                End Select
            Next
        End If
        ' #12:00:00 AM# is the default Date, meaning no -d switch was found.
        If TargetDate = #12:00:00 AM# Then
            TargetDate = Today
        End If
        If KNo = "" Then
            MessageBox.Show("患者が指定されていません")
            Environment.Exit(0)
        End If
        KI = GR.GetKanjya(KNo, False)

        If KI.KanjyaMei = "" Then
            MessageBox.Show("この患者は登録されていません")
            Environment.Exit(0)
        End If
        ' Creates the CP and Clinical folders if missing; a creation error is caught so startup
        ' continues, and DataSave creates Clinical again before writing.
        If Not NFol.FolderExt(NFil.GetFullPath(GR.GetPatientFolder(KI.KaruteNo), "CP")) Then
            Try
                IO.Directory.CreateDirectory(NFil.GetFullPath(GR.GetPatientFolder(KI.KaruteNo), "CP"))
            Catch ex As Exception

            End Try
        End If
        If Not NFol.FolderExt(NFil.GetFullPath(GR.GetPatientFolder(KI.KaruteNo), "Clinical")) Then
            Try
                IO.Directory.CreateDirectory(NFil.GetFullPath(GR.GetPatientFolder(KI.KaruteNo), "Clinical"))
            Catch ex As Exception

            End Try
        End If
        ' Header shows patient number, name and sex; age and birth date are added only when a
        ' birth date is stored.
        tKanjya.Text = GR.GetPatientNo(KI.KaruteNo) & " " & KI.KanjyaMei & " " & KI.SexName & " "
        If KI.Tanjyobi <> #12:00:00 AM# Then
            tKanjya.Text = tKanjya.Text & KI.Nenrei & "才(" & KI.Tanjyobi.ToString("yyyy/MM/dd") & ")"
        End If
        ' Shows both staff names, whichever single one is set, or nothing.
        If KI.TantoIshi <> "" And KI.TantoEiseishi <> "" Then
            tTanto.Text = "担当Dr:" & KI.TantoIshi & " / 担当DH:" & KI.TantoEiseishi
        Else
            If KI.TantoIshi <> "" Then
                tTanto.Text = "担当Dr:" & KI.TantoIshi
            Else
                If KI.TantoEiseishi <> "" Then
                    tTanto.Text = "担当DH:" & KI.TantoEiseishi
                Else
                    tTanto.Text = ""
                End If
            End If
        End If
        ' The note presets are optional; Nothing means NewData gives no default note and the note
        ' dialog gets no list.
        If NFil.FileExt(GR.GetBaseFolder, "Master\RCBiko.xml") Then
            BikoM = CType(GR.NXmlClass.LoadXmlClass(NFil.GetFullPath(GR.GetBaseFolder, "Master\RCBiko.xml"), GetType(List(Of BikoMasterItem))), List(Of BikoMasterItem))
        Else
            BikoM = Nothing
        End If
        If NFil.FileExt(GR.GetBaseFolder, "Master\RCMaster.xml") Then
            RM = CType(GR.NXmlClass.LoadXmlClass(NFil.GetFullPath(GR.GetBaseFolder, "Master\RCMaster.xml"), GetType(RCMaster)), RCMaster)
        Else
            MessageBox.Show("リスク管理マスタを作成して下さい")
            Environment.Exit(0)
            Exit Sub
        End If

        Functions.SetTantoCmb(BS, CmbIshi, TantosyaEnum.Dr, True)
        Functions.SetTantoCmb(BS, CmbEiseishi, TantosyaEnum.Dh, True)

        ' Looks for a saved record dated exactly TargetDate; Date equality includes the time part,
        ' so a -d value with a time matches no record and a blank one is made.
        MakeList()
        RD = (From c In RL Where c.Kensabi = TargetDate).FirstOrDefault
        If RD Is Nothing Then
            NewData(TargetDate)
        End If
        ' In normal mode a record that fails to open is replaced by a blank record for the same
        ' date; in picture mode the process ends with -1 before any window is shown.
        Try
            OpenData()
        Catch ex As Exception
            If MakePictureMode = False Then
                MessageBox.Show("エラーが発生し" & TargetDate.ToString("yyyy/MM/dd") & "のデータを開けませんでした")
                NewData(TargetDate)
                OpenData()
            Else
                Environment.Exit(-1)
            End If


        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds one row per item in RD, taking row i's definition from RM.Items(i) or a blank
    ''' master item past the end of the master. While doing so it records which row carries each
    ''' linked Relation; if two master items share a Relation, the later index wins.
    ''' </summary>
    Private Sub OpenData()
        Lst.Clear()
        NotSave = False

        NotAction = True
        Dim PcrIndex = -1
        Dim BopIndex = -1
        Dim PI4Index = -1
        Dim PI6Index = -1
        Dim NenreiIndex = -1
        Dim DiagIndex = -1
        For i = 0 To RD.Items.Count - 1
            If RM.Items.Count > i Then
                Lst.Add(RM.Items(i))
                Select Case RM.Items(i).Relation
                    Case RCMasterItem.RelationEnum.PCR
                        PcrIndex = i
                    Case RCMasterItem.RelationEnum.PI4
                        PI4Index = i
                    Case RCMasterItem.RelationEnum.PI6
                        PI6Index = i
                    Case RCMasterItem.RelationEnum.BOP
                        BopIndex = i
                    Case RCMasterItem.RelationEnum.CPI
                        DiagIndex = i
                    Case RCMasterItem.RelationEnum.Nenrei
                        NenreiIndex = i
                End Select
            Else
                Lst.Add(New RCMasterItem)
            End If
        Next
        '//同じ名称がある場合は、セット済みにする。
        For Me1 = 0 To RD.Items.Count - 1
            ' First pass: each record item goes to the first row not yet set whose master name
            ' equals the item's name, copying value, note and rating. Both sides are flagged so a
            ' row is not reused and repeated names fill successive rows. A rating past the combo's
            ' range falls back to the last option: with 4 options (index 3) a stored 5 selects 3.
            Dim c = RD.Items(Me1)
            For me2 = 0 To RD.Items.Count - 1
                If Not (Lst.Items(me2).SetFlg) Then
                    If c.Meisyo = Lst.Items(me2).MItem.Meisyo Then
                        Lst.Items(me2).SetFlg = True
                        Lst.Items(me2).tValue.Text = c.Value
                        Lst.Items(me2).tBiko.Text = c.Biko
                        If Lst.Items(me2).tCmb.Items.Count - 1 >= c.Hyoka Then
                            Lst.Items(me2).tCmb.SelectedIndex = c.Hyoka
                            Lst.Items(me2).SButton(c.Hyoka).IsChecked = True
                        Else
                            Lst.Items(me2).tCmb.SelectedIndex = Lst.Items(me2).tCmb.Items.Count - 1
                            Lst.Items(me2).SButton(Lst.Items(me2).tCmb.Items.Count - 1).IsChecked = True
                        End If
                        Lst.Items(me2).Item = c
                        c.SetFlg = True
                        Exit For
                    End If
                End If
            Next
        Next
        '//項目バー
        For me1 = 0 To RD.Items.Count - 1
            ' Second pass: named items still unmatched go into the first free row as locked rows,
            ' showing the stored rating as text with the combo hidden; any such row sets NotSave.
            ' Items with an empty name stay unplaced and their rows keep the master's content.
            Dim c = RD.Items(me1)
            If Not (c.SetFlg) And c.Meisyo <> "" Then
                For me2 = 0 To RD.Items.Count - 1
                    Try
                        If Not (Lst.Items(me2).SetFlg) Then
                            Lst.Items(me2).tMeisyo.Text = c.Meisyo
                            Lst.Items(me2).LockFlg = True
                            Lst.Items(me2).tBiko.Text = c.Biko
                            Lst.Items(me2).LockTextBlock.Text = c.Hyoka
                            Lst.Items(me2).LockTextBlock.Visibility = Visibility.Visible
                            Lst.Items(me2).tValue.Text = c.Value
                            Lst.Items(me2).tCmb.Visibility = Windows.Visibility.Collapsed
                            Lst.Items(me2).Item = c
                            Lst.Items(me2).SetFlg = True
                            c.SetFlg = True
                            NotSave = True
                            Exit For
                        End If
                    Catch ex As Exception

                    End Try
                Next
            End If
        Next

        tDate.Text = RD.Kensabi.ToString("yyyy/MM/dd")
        ' Cleared before the stored names are assigned so a selection from the previously shown
        ' record does not remain.
        CmbEiseishi.SelectedIndex = -1
        CmbIshi.SelectedIndex = -1

        CmbEiseishi.Text = RD.TantoEiseishi
        CmbIshi.Text = RD.TantoIshi
        tBiko.Text = RD.Biko
        ' The judgement picture is shown only when a file name is stored and that file exists
        ' under Master\RCHantei; otherwise the button's picture is cleared.
        If RD.HanteiImage <> "" Then
            If NFil.FileExt(NFil.GetFullPath(GR.GetBaseFolder, "Master\RCHantei\" & RD.HanteiImage)) Then
                Dim bit = New BitmapImage
                Functions.ReadBitmapImageFromStream(bit, NFil.GetFullPath(GR.GetBaseFolder, "Master\RCHantei\" & RD.HanteiImage))
                CmdHantei.DataContext = bit
            Else
                CmdHantei.DataContext = Nothing
            End If
        Else
            CmdHantei.DataContext = Nothing
        End If

        ' Linked rows take values from other files in the same Clinical folder. For the PCR row
        ' the newest PLAQUE*.xml dated on or before the record wins: with plaque files from day 1
        ' and day 10 and a record on day 5, day 1 is used. With no such file the row keeps its
        ' stored value.
        Dim fl As New IO.DirectoryInfo(IO.Path.Combine(GR.GetPatientFolder(KNo), "Clinical"))
        If PcrIndex > -1 Then
            Dim PlList As New List(Of PlaqueItem)
            If fl.Exists Then
                For Each fl2 In fl.GetFiles("PLAQUE*.xml")
                    Dim PI = CType(GR.NXmlClass.LoadXmlClass(fl2.FullName, GetType(PlaqueItem)), PlaqueItem)
                    If Not PI Is Nothing Then
                        PlList.Add(PI)
                    End If
                Next
                Dim PL = (From c In PlList Where c.Kensabi <= RD.Kensabi Order By c.Kensabi Descending).FirstOrDefault
                If Not (PL Is Nothing) Then
                    Lst.Items(PcrIndex).tValue.Text = PL.Pcr
                    Lst.SetIndex(Lst.Items(PcrIndex))
                End If
            End If
        End If
        ' One pocket record, chosen by the same on-or-before rule, feeds BOP, PI4 and PI6, each
        ' only if a row has that Relation.
        If BopIndex > -1 Or PI4Index > -1 Or PI6Index > -1 Then
            Dim PL As New List(Of PocketItem)
            If fl.Exists Then
                For Each fl2 In fl.GetFiles("POCKET*.xml")
                    Dim PI = CType(GR.NXmlClass.LoadXmlClass(fl2.FullName, GetType(PocketItem)), PocketItem)
                    If Not PI Is Nothing Then
                        PL.Add(PI)
                    End If
                Next

                Dim PCItem = (From c In PL Where c.Kensabi <= RD.Kensabi Order By c.Kensabi Descending).FirstOrDefault
                If Not (PCItem Is Nothing) Then
                    If BopIndex > -1 Then
                        Lst.Items(BopIndex).tValue.Text = PCItem.BOP
                        Lst.SetIndex(Lst.Items(BopIndex))
                    End If
                    If PI4Index > -1 Then
                        Lst.Items(PI4Index).tValue.Text = PCItem.PI4
                        Lst.SetIndex(Lst.Items(PI4Index))
                    End If
                    If PI6Index > -1 Then
                        Lst.Items(PI6Index).tValue.Text = PCItem.PI6
                        Lst.SetIndex(Lst.Items(PI6Index))
                    End If
                End If
            End If
        End If
        ' The CPI row takes the Point of the newest diagnosis file dated on or before the record.
        If DiagIndex > -1 Then
            Dim PL As New List(Of DiagItem)
            If fl.Exists Then
                For Each fl2 In fl.GetFiles("DIAG*.xml")
                    Dim PI = CType(GR.NXmlClass.LoadXmlClass(fl2.FullName, GetType(DiagItem)), DiagItem)
                    If Not PI Is Nothing Then
                        PL.Add(PI)
                    End If
                Next
                Dim PCItem = (From c In PL Where c.Kensabi <= RD.Kensabi Order By c.Kensabi Descending).FirstOrDefault
                If Not (PCItem Is Nothing) Then
                    Lst.Items(DiagIndex).tValue.Text = PCItem.Point
                    Lst.SetIndex(Lst.Items(DiagIndex))
                End If
            End If
        End If
        NotAction = False
        ' The age row always takes KI.Nenrei, not a value tied to the record date.
        If NenreiIndex > -1 Then
            Lst.Items(NenreiIndex).tValue.Text = KI.Nenrei
            Lst.SetIndex(Lst.Items(NenreiIndex))
        End If
        ' Filling the note, staff and rating fields above fires the change handlers, so DataChange
        ' is reset after the chart is drawn; otherwise a record just opened would prompt to save.
        SetData()
        DataChange = False
        ' In picture mode the process writes the chart JPEG for this record and exits with 0 on
        ' success or -1 on failure. This happens inside the constructor, so the window is never
        ' shown. RC.exe's own start (RCStart) serves -a before any window is made.
        If MakePictureMode Then
            Try
                ' The image name matches the CP\RC<yyyyMMdd>.jpg name DataSave writes for the same
                ' record date.
                Dim ImageFile = NFil.GetFullPath(GR.GetPatientFolder(RD.KNo), "CP\RC" & RD.Kensabi.ToString("yyyyMMdd") & ".jpg")
                If SetImage(RD, ImageFile) Then
                    Environment.Exit(0)
                Else
                    Environment.Exit(-1)
                End If
            Catch ex As Exception
                Environment.Exit(-1)
            End Try

        End If
    End Sub
    ''' <summary>
    ''' Returns True when the caller may go on. Nothing changed or a locked record means no prompt;
    ''' Yes returns DataSave's result, so a failed save blocks; No goes on and drops the edits;
    ''' Cancel returns False.
    ''' </summary>
    Private Function CheckAndSave() As Boolean
        If DataChange = False Then
            Return True
        ElseIf NotSave Then
            Return True
        Else
            Dim answer = MessageBox.Show("保存しますか", "", MessageBoxButton.YesNoCancel, MessageBoxImage.Question)
            Select Case answer
                Case MessageBoxResult.Cancel
                    Return False
                Case MessageBoxResult.Yes
                    Return DataSave()
                Case MessageBoxResult.No
                    Return True
            End Select
            Return True
        End If
    End Function
    ''' <summary>
    ''' Draws into the window's chart C1C, or into a given chart with larger 30-point axis labels.
    ''' Each row's value is the selected rating index divided by the master Level (Level 4, index 2
    ''' gives 0.5); 0 becomes 0.1 so the lowest rating still shows. Locked rows use their stored
    ''' HyokaChart.
    ''' </summary>
    Public Sub SetData(Optional ByVal c As C1.WPF.C1Chart.C1Chart = Nothing)
        Dim BigFlg = False
        If c Is Nothing Then
            c = C1C
        Else
            BigFlg = True
        End If
        Dim Lbl As New List(Of String)
        Dim D As New List(Of Double)
        For Each Item In Lst.Items
            Lbl.Add(Item.tMeisyo.Text)
            Dim val As Double
            If Item.LockFlg Then
                val = Item.Item.HyokaChart
            Else
                val = CDbl(Item.tCmb.SelectedIndex) / CDbl(Item.MItem.Level)
                If val = 0.0 Then
                    val = 0.1
                End If
            End If
            D.Add(val)
        Next
        c.Data.Children.Clear()
        c.Data.ItemNames = Lbl
        Dim ds As New C1.WPF.C1Chart.DataSeries
        ds.Label = "Score"
        ds.ValuesSource = D.ToArray
        c.Data.Children.Add(ds)
        ' The Y range is fixed at 0 to 1 to match the rating ratio, and the axis is hidden so only
        ' the item labels show.
        c.View.AxisY.Max = 1.0
        c.View.AxisY.Min = 0.0
        c.View.AxisY.MinorGridStrokeThickness = 0
        c.View.AxisY.MajorGridStrokeThickness = 0
        c.View.AxisY.Visible = False
        c.View.AxisX.MajorGridStrokeThickness = 0
        ' A one-brush palette gives the single Score series its colour.
        Dim BC(0) As SolidColorBrush
        BC(0) = New SolidColorBrush(ColorConverter.ConvertFromString("#0080FF"))
        c.CustomPalette = BC
        c.View.AxisX.FontFamily = CType(FindResource("GlobalFont"), FontFamily)
        If BigFlg Then
            c.View.AxisX.FontSize = 30
        End If
    End Sub
    ''' <summary>
    ''' Builds a fresh RCItem from the rows rather than editing RD. A value is stored only when the
    ''' value box is visible and numeric, else 0. The rating is kept three ways: option text, index,
    ''' and index divided by Level for the chart.
    ''' </summary>
    Private Function DataSave() As Boolean
        Dim cl As New RCItem
        cl.Items = New List(Of RCSubItem)
        For i = 0 To Lst.Items.Count - 1
            Dim c As New RCSubItem
            Dim li As NEList.NEListItem = Lst.Items(i)
            c.Biko = li.tBiko.Text
            c.Meisyo = li.tMeisyo.Text
            If li.tValue.Visibility = Windows.Visibility.Visible AndAlso IsNumeric(li.tValue.Text) Then
                c.Value = CDbl(li.tValue.Text)
            Else
                c.Value = 0.0
            End If
            c.HyokaMeisyo = CType(li.tCmb.SelectedItem, TextBlock).Text
            c.HyokaChart = CDbl(li.tCmb.SelectedIndex) / CDbl(li.MItem.Level)
            c.Hyoka = li.tCmb.SelectedIndex
            cl.Items.Add(c)
        Next
        cl.Biko = tBiko.Text
        ' The date comes from tDate, which CmdDateChange may have moved; the staff and note come
        ' from the controls.
        cl.Kensabi = CDate(tDate.Text)
        cl.KNo = GR.GetPatientNo(KI.KaruteNo)
        cl.TantoEiseishi = CmbEiseishi.Text
        cl.TantoIshi = CmbIshi.Text
        ' The judgement file name is copied from RD, because picking or clearing a picture writes
        ' straight into RD.
        cl.HanteiImage = RD.HanteiImage
        Try
            If Not NFol.FolderExt(NFil.GetFullPath(GR.GetPatientFolder(KI.KaruteNo), "Clinical")) Then
                IO.Directory.CreateDirectory(NFil.GetFullPath(GR.GetPatientFolder(KI.KaruteNo), "Clinical"))
            End If
            ' After a date move, every file saved under the old date is deleted first (record XML,
            ' both thumbnails, chart JPEG and index XML), TpAllNewFlg is set for the close
            ' handler, and the move is logged.
            If OldDate <> #12:00:00 AM# Then
                NFil.FileDelete(NFil.GetFullPath(GR.GetPatientFolder(cl.KNo), "Clinical\RC" & OldDate.ToString("yyyyMMdd") & ".xml"))
                NFil.FileDelete(NFil.GetFullPath(GR.GetPatientFolder(cl.KNo), "CP\Thumbnail\RC" & OldDate.ToString("yyyyMMdd") & ".jpg"))
                NFil.FileDelete(NFil.GetFullPath(GR.GetPatientFolder(cl.KNo), "CP\Thumbnail500\RC" & OldDate.ToString("yyyyMMdd") & ".jpg"))
                NFil.FileDelete(NFil.GetFullPath(GR.GetPatientFolder(cl.KNo), "CP\RC" & OldDate.ToString("yyyyMMdd") & ".jpg"))
                NFil.FileDelete(NFil.GetFullPath(GR.GetPatientFolder(cl.KNo), "CP\RC" & OldDate.ToString("yyyyMMdd") & ".xml"))
                TpAllNewFlg = True
                GR.SetLog("RC", GR.GetPatientNo(KI.KaruteNo), KI.KanjyaMei, "(日付変更削除)" & OldDate.ToString("yyyyMMdd"), 0, #12:00:00 AM#, "")
            End If
            ' SaveXmlClass reports success as a Boolean; on False nothing else is written and the
            ' save fails. On success any thumbnails for the new chart's name are deleted so none
            ' from an older chart remain.
            If GR.NXmlClass.SaveXmlClass(NFil.GetFullPath(GR.GetPatientFolder(cl.KNo), "Clinical\RC" & cl.Kensabi.ToString("yyyyMMdd") & ".xml"), cl, GetType(RCItem), False, Nothing) Then
                Dim NewImage = NFil.GetFullPath(GR.GetPatientFolder(cl.KNo), "CP\RC" & cl.Kensabi.ToString("yyyyMMdd") & ".jpg")
                NFil.FileDelete(MakeThumbnail.GetThumFileName(NewImage))
                NFil.FileDelete(MakeThumbnail.GetThumFileName500(NewImage))
                '//CPに保存するファイル名
                Dim NewImageXML = NFil.GetFullPath(GR.GetPatientFolder(cl.KNo), "CP\RC" & cl.Kensabi.ToString("yyyyMMdd") & ".xml")
                '//imageInfomationファイル作成
                Dim II As New ImageInfomation
                ' The index XML names the clinical XML as its source and marks the entry as a
                ' Clinical image for this record's date.
                II.SourceFile = "RC" & cl.Kensabi.ToString("yyyyMMdd") & ".xml"
                II.ImageDate = RD.Kensabi
                II.ExeID = ExeIDEnum.RC
                II.ImageType = ImageTypeEnum.Clinical
                II.KNo = GR.GetPatientNo(KNo)
                ' The chart JPEG is written only when the index XML was saved; the index path is
                ' queued for the close handler.
                If GR.NXmlClass.SaveXmlClass(NewImageXML, II, GetType(ImageInfomation), False, GR) Then
                    SetImage(cl, NewImage)
                    sXInfo.Add(NewImageXML)
                    TpNewFlg = True
                End If
                ' Afterwards RD becomes the saved copy, OldDate is cleared so the next save
                ' deletes nothing, and MakeList puts the date into RL and KL. Any exception in
                ' this block returns False.
                GR.SetLog("RC", GR.GetPatientNo(KI.KaruteNo), KI.KanjyaMei, cl.Kensabi & "のデータを保存しました", 0, #12:00:00 AM#, "")
                DataChange = False
                RD = cl
                OldDate = #12:00:00 AM#
                MakeList()
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' A False from CheckAndSave cancels the close. In PlusMode, when Functions.CheckTPProcess is
    ''' True, DE.exe is started from this program's folder with "/r /k &lt;patient&gt;". After a
    ''' delete or date move only that is passed; after saves each queued index XML is added as a
    ''' quoted /x argument. With neither flag nothing is started.
    ''' </summary>
    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles MyBase.Closing
        If Not CheckAndSave() Then
            e.Cancel = True
        Else
            If PlusMode Then
                If Functions.CheckTPProcess Then
                    Dim TpExe As String = IO.Path.GetDirectoryName(System.Diagnostics.Process.GetCurrentProcess.MainModule.FileName)
                    If TpAllNewFlg Then
                        System.Diagnostics.Process.Start(IO.Path.Combine(TpExe, "DE.exe"), "/r /k " & KI.KaruteNo)
                    Else
                        If TpNewFlg Then
                            If sXInfo.Count = 0 Then
                                System.Diagnostics.Process.Start(IO.Path.Combine(TpExe, "DE.exe"), "/r /k " & KI.KaruteNo)
                            Else
                                Dim sX = "/r /k " & KI.KaruteNo
                                For Each s In sXInfo
                                    sX = sX & " /x " & """" & s & """"
                                Next
                                System.Diagnostics.Process.Start(IO.Path.Combine(TpExe, "DE.exe"), sX)
                            End If
                        End If
                    End If
                End If
            End If
            '　ウィンドウ位置の保存
            WinOpe.SaveWindowPosition()
        End If
    End Sub
    ''' <summary>
    ''' Opens the preset-note dialog with the current note; on OK the returned text replaces it,
    ''' which also marks the data changed.
    ''' </summary>
    Private Sub CmdBiko_Click(sender As Object, e As RoutedEventArgs) Handles CmdBiko.Click
        Dim dlg As New WinBikoSelect
        dlg.BM = BikoM
        dlg.Owner = Me
        dlg.BikoString = tBiko.Text
        If dlg.ShowDialog Then
            tBiko.Text = dlg.BikoString
        End If
    End Sub

    ''' <summary>
    ''' Starts an unsaved record with BS.RCCount empty items; the first preset flagged DFlg supplies
    ''' its note. It joins RL only once saved.
    ''' </summary>
    Private Sub NewData(ByVal Kensabi As Date)
        RD = New RCItem
        If Not BikoM Is Nothing Then
            Dim c = (From p In BikoM Where p.DFlg = True).FirstOrDefault
            If Not c Is Nothing Then
                RD.Biko = c.Biko
            End If
        End If
        RD.Kensabi = Kensabi
        RD.KNo = GR.GetPatientNo(KI.KaruteNo)
        RD.Items = New List(Of RCSubItem)
        For i = 0 To BS.RCCount - 1
            RD.Items.Add(New RCSubItem)
        Next
    End Sub

    ''' <summary>
    ''' The saved dates are handed to the calendar before the save check; a picked date opens its
    ''' saved record or a blank one.
    ''' </summary>
    Private Sub CmdCal_Click(sender As Object, e As RoutedEventArgs) Handles CmdCal.Click
        UI.SelectedList = KL
        If CheckAndSave() Then
            UI.Owner = Me
            UI.SelectedDate = CDate(tDate.Text)
            If UI.ShowCalendar Then
                RD = (From c In RL Where c.Kensabi = UI.SelectedDate).FirstOrDefault
                If RD Is Nothing Then
                    NewData(UI.SelectedDate)
                End If
                OpenData()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Offers only saved dates; with none it stops after a message.
    ''' </summary>
    Private Sub CmdData_Click(sender As Object, e As RoutedEventArgs) Handles CmdData.Click
        If KL.Count = 0 Then
            MessageBox.Show("保存済みデータはありません")
            Exit Sub
        End If
        If CheckAndSave() Then
            Dim dlg As New WinDateSelect
            dlg.Owner = Me
            For Each c In KL
                dlg.Add(c)
            Next
            If dlg.ShowDialog Then
                RD = (From c In RL Where c.Kensabi = CDate(dlg.SelectedDate)).FirstOrDefault
                If RD Is Nothing Then
                    NewData(CDate(dlg.SelectedDate))
                End If
                OpenData()
            End If
        End If
    End Sub

    ''' <summary>
    ''' One handler for four buttons, told apart by the sender's Name.
    ''' </summary>
    Private Sub MainButton_Click(sender As Object, e As RoutedEventArgs) Handles CmdSave.Click, CmdPrint.Click, CmdDelete.Click, CmdDateChange.Click
        Select Case CType(sender, Button).Name
            Case "CmdSave"
                ' Locked records (NotSave) are rejected before DataSave runs.
                If NotSave = True Then
                    MessageBox.Show("このデータは保存できません")
                    Exit Sub
                End If
                If DataSave() Then
                    UI.ShowSave(CType(FindResource("BG"), Brush), CType(FindResource("BD"), Brush), Me, 500)
                Else
                    MessageBox.Show("保存に失敗しました")
                End If
            ' Deletes all five files for the shown date, logs it, sets TpAllNewFlg, reloads the
            ' lists and opens today's record or a blank one.
            Case "CmdDelete"
                If MessageBox.Show("削除してもよろしいですか", "", MessageBoxButton.YesNo) = MessageBoxResult.No Then
                    Exit Sub
                End If
                NFil.FileDelete(NFil.GetFullPath(GR.GetPatientFolder(KI.KaruteNo), "Clinical\RC" & RD.Kensabi.ToString("yyyyMMdd") & ".xml"))
                NFil.FileDelete(NFil.GetFullPath(GR.GetPatientFolder(KI.KaruteNo), "CP\RC" & RD.Kensabi.ToString("yyyyMMdd") & ".jpg"))
                NFil.FileDelete(NFil.GetFullPath(GR.GetPatientFolder(KI.KaruteNo), "CP\Thumbnail\RC" & RD.Kensabi.ToString("yyyyMMdd") & ".jpg"))
                NFil.FileDelete(NFil.GetFullPath(GR.GetPatientFolder(KI.KaruteNo), "CP\Thumbnail500\RC" & RD.Kensabi.ToString("yyyyMMdd") & ".jpg"))
                NFil.FileDelete(NFil.GetFullPath(GR.GetPatientFolder(KI.KaruteNo), "CP\RC" & RD.Kensabi.ToString("yyyyMMdd") & ".xml"))
                GR.SetLog("RC", KI.KaruteNo, KI.KanjyaMei, "(削除)" & RD.Kensabi.ToString("yyyyMMdd"), 0, #12:00:00 AM#, "")
                TpAllNewFlg = True
                MakeList()
                RD = (From c In RL Where c.Kensabi = Today).FirstOrDefault
                If RD Is Nothing Then
                    NewData(Today)
                End If
                OpenData()
                DataChange = False
            ' Only moves the shown record's date in memory and marks it changed; the old files are
            ' moved away at the next save through OldDate. FirstOrDefault yields the zero Date
            ' when no saved record has the picked date, which is what allows the move.
            Case "CmdDateChange"
                UI.SelectedList = KL
                UI.Owner = Me
                UI.SelectedDate = CDate(tDate.Text)
                If UI.ShowCalendar Then
                    If (From c In KL Where c = UI.SelectedDate).FirstOrDefault() = #12:00:00 AM# Then
                        OldDate = CDate(tDate.Text)
                        tDate.Text = UI.SelectedDate
                        RD.Kensabi = UI.SelectedDate
                        DataChange = True
                    Else
                        MessageBox.Show("検査データが既に存在します")
                    End If
                End If
            Case "CmdPrint"
                ' Printing saves first, unless the record is locked. If that save succeeds,
                ' DataChange is False and Print does not prompt. If it fails, the flag stays True
                ' and Print offers the save again.
                If Not NotSave Then
                    DataChange = True
                    DataSave()
                End If
                Print()
        End Select
    End Sub
    ''' <summary>
    ''' Runs the save check again, then opens the print dialog with the patient, the current record
    ''' and this window.
    ''' </summary>
    Private Sub Print()
        If CheckAndSave() Then
            Dim dlg As New WinPrint
            dlg.PL.Initialize(GR, BS, GetType(KQPrint), "RC", "")
            dlg.Owner = Me
            dlg.MWindow = Me
            dlg.Patient = KI
            dlg.Registry = GR
            dlg.Settings = BS
            dlg.ViewHelper = UI
            dlg.CurrentRecord = RD
            dlg.ShowDialog()
        End If
    End Sub
    ''' <summary>
    ''' Begins storyboard "sbe" while the dock has zero width and "sbs" otherwise.
    ''' </summary>
    Private Sub CmdPicWinOpen_Click(sender As Object, e As RoutedEventArgs) Handles CmdPicWinOpen.Click
        If NELDock.ActualWidth = 0 Then
            CType(FindResource("sbe"), Storyboard).Begin()
        Else
            CType(FindResource("sbs"), Storyboard).Begin()
        End If
    End Sub

    ''' <summary>
    ''' The staff combos and the note mark the data changed; they also fire while OpenData fills the
    ''' fields, which is why OpenData resets DataChange at its end.
    ''' </summary>
    Private Sub Cmb_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles CmbEiseishi.SelectionChanged, CmbIshi.SelectionChanged
        DataChange = True
    End Sub

    Private Sub tBiko_TextChanged(sender As Object, e As TextChangedEventArgs) Handles tBiko.TextChanged
        DataChange = True
    End Sub

    Private Sub CmdClose_Click(sender As Object, e As RoutedEventArgs) Handles CmdClose.Click
        Close()
    End Sub
    ''' <summary>
    ''' The picture buttons are built only on the first open, one 120-by-120 button per JPEG in
    ''' Master\RCHantei with the file name in Tag, so files added later appear only after a restart.
    ''' </summary>
    Private Sub CmdHantei_Click(sender As Object, e As RoutedEventArgs) Handles CmdHantei.Click
        If WHantei.Children.Count = 0 Then
            Dim fli As New IO.DirectoryInfo(NFil.GetFullPath(GR.GetBaseFolder, "Master\RCHantei"))

            If fli.Exists Then
                For Each pi In fli.GetFiles("*.jpg")
                    Dim bit = New BitmapImage
                    Functions.ReadBitmapImageFromStream(bit, pi.FullName)
                    Dim b = New Button
                    Dim i = New Image

                    b.Template = CType(FindResource("HanteiTemplate"), ControlTemplate)
                    b.Margin = New Thickness(5, 5, 0, 0)
                    i.Source = bit
                    i.Stretch = Stretch.Uniform
                    b.Content = i
                    b.Tag = pi.Name
                    b.Width = 120
                    b.Height = 120
                    AddHandler b.Click, AddressOf CmdHanteiItem_Click
                    WHantei.Children.Add(b)
                Next
            End If
        End If
        HanteiGrid.Visibility = Windows.Visibility.Visible
    End Sub
    ''' <summary>
    ''' Clears the picture and the stored name in RD; DataSave copies that name, so the removal is
    ''' kept at the next save.
    ''' </summary>
    Private Sub CmdHanteiDelete_Click(sender As Object, e As RoutedEventArgs) Handles CmdHanteiDelete.Click
        CmdHantei.DataContext = Nothing
        RD.HanteiImage = ""
    End Sub
    ''' <summary>
    ''' Shows the clicked picture and stores its file name from Tag in RD, then hides the picker.
    ''' </summary>
    Private Sub CmdHanteiItem_Click(sender As Object, e As RoutedEventArgs)
        Dim c = DirectCast(sender, Button)
        CmdHantei.DataContext = CType(c.Content, Image).Source
        RD.HanteiImage = c.Tag
        HanteiGrid.Visibility = Windows.Visibility.Collapsed
    End Sub

    Private Sub CmdHanteiClose_Click(sender As Object, e As RoutedEventArgs) Handles CmdHanteiClose.Click
        HanteiGrid.Visibility = Windows.Visibility.Collapsed
    End Sub
    ''' <summary>
    ''' Restores the position kept under the "RC" key given to WindowOperation in the constructor.
    ''' </summary>
    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        '　ウィンドウ位置の復元
        WinOpe.LoadWindowPosition()
    End Sub
End Class
