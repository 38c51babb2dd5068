' Edits one patient's dental treatment plan for a single date in a WPF window. The constructor
' builds the three fixed row lists, reads the patient number and date from the command line, and
' loads the optional remark and intraoral masters. It then picks the saved plan for that date, or
' a new one, and calls OpenData to fill the screen. Edits, picture picks and remark changes set
' DataChange, and CheckAndSave runs before anything replaces the shown plan or closes the window.
' DataSave copies the screen back into CKI and writes it through CKFile. Linked exam records are
' kept on the plan only as dates, and their file names are rebuilt from those dates on open.
Imports System.ComponentModel
Imports System.IO
Imports System.Linq
Imports System.Timers
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Imaging
Imports System.Windows.Media.Media3D
Imports System.Windows.Threading
Imports Microsoft.Win32

Public Class MainWindow
    ''' <summary>
    ''' All saved plans of the patient as loaded by MakeList; every lookup by date searches this
    ''' list, and only MakeList refills it.
    ''' </summary>
    Public CKLst As New List(Of CKItem)
    ''' <summary>
    ''' Creation dates of the saved plans, newest first; handed to the calendar and the date list,
    ''' and used to refuse a date change onto a taken date.
    ''' </summary>
    Dim KL As New List(Of Date)
    Public gr As New GlobalRegistry(False, True, False)
    ''' <summary>
    ''' Taken from gr once when the window is built; the constructor exits when it is Nothing.
    ''' </summary>
    Public BS As BaseSettingInfo = gr.BS
    Public UI As New UIHelper(gr, BS)

    ''' <summary>
    ''' Exam records linked to the plan, loaded from the patient's Clinical folder; CmdPrint refuses
    ''' to print unless Plaque, Pocket and Kokujyoho are all loaded.
    ''' </summary>
    Public Property Pocket As PocketItem
    Public Property Plaque As PlaqueItem
    Public Property Kokujyoho As KokuItem
    Public Property RC As RCItem

    ''' <summary>
    ''' The plan shown on screen; OpenData reads from it and DataSave writes into it, so it must be
    ''' set before either runs.
    ''' </summary>
    Public CKI As CKItem
    Friend KKMaster As KokuMaster
    ''' <summary>
    ''' Set by any edit, cleared by OpenData and by a successful DataSave; CheckAndSave asks to save
    ''' only while it is True.
    ''' </summary>
    Public DataChange As Boolean
    Private KI As KanjyaItem
    Private NotAction As Boolean = False
    Private IInfo As IINInfo

    Private KNo As String
    Private Shinryobi As Date
    ''' <summary>
    ''' First date of a plan renamed by CmdDateChange and not yet saved; Nothing means no rename is
    ''' pending, and it is passed to CKFile.Save.
    ''' </summary>
    Private OldDate As Date
    ''' <summary>
    ''' Scratch for SetKokujyoho: reset for each tooth, filled by KokuCheck, then copied to KokuL
    ''' rows.
    ''' </summary>
    Private TempKK(6) As Integer

    ''' <summary>
    ''' Remark masters for the three remark buttons; each stays Nothing when its XML file is
    ''' missing.
    ''' </summary>
    Private BikoM1, BikoM2, BikoM3 As List(Of BikoMasterItem)
    ''' <summary>
    ''' Reloads the saved plans from disk and rebuilds KL; call it after anything that adds or
    ''' removes a plan file so date lookups see the change.
    ''' </summary>
    Public Sub MakeList()
        CKLst = CKFile.Load(gr, KNo)
        KL.Clear()
        Dim NewestFirst = From n1 In CKLst Order By (n1.Sakuseibi) Descending
        For Each n1 In NewestFirst
            KL.Add(n1.Sakuseibi)
        Next
    End Sub
    Public Sub New()
        ' この呼び出しは、Windows フォーム デザイナで必須です。
        InitializeComponent()
        ' The row lists get a back reference to this window before any rows are added.
        KokuL.MWindow = Me
        CL.MWindow = Me
        PL.MWindow = Me
        'アイテム設定
        Dim cx As CKSubItem
        ' Row order matters: OpenData restores and DataSave stores rows by index, and SetKokujyoho
        ' writes to KokuL rows 0, 1, 2, 3 and 5 by fixed position, so inserting or reordering a
        ' row here shifts saved data onto other rows.
        cx = New CKSubItem With {.Meisyo = "むし歯", .Meisyo3 = "本", .Kbn = 1}
        KokuL.Add(cx)
        cx = New CKSubItem With {.Meisyo = "修復物の不適合", .Meisyo3 = "本", .Kbn = 1}
        KokuL.Add(cx)
        cx = New CKSubItem With {.Meisyo = "根の感染", .Meisyo3 = "本", .Kbn = 1}
        KokuL.Add(cx)
        cx = New CKSubItem With {.Meisyo = "歯のないところ", .Meisyo3 = "本", .Kbn = 1}
        KokuL.Add(cx)
        cx = New CKSubItem With {.Meisyo = "歯並びの問題", .Meisyo3 = "本", .Kbn = 3}
        KokuL.Add(cx)
        cx = New CKSubItem With {.Meisyo = "親しらず", .Meisyo3 = "本", .Kbn = 1}
        KokuL.Add(cx)
        cx = New CKSubItem With {.Meisyo = "つめる治療（直接）", .Meisyo3 = "本", .Kbn = 1}
        CL.Add(cx)
        cx = New CKSubItem With {.Meisyo = "つめる治療（型採り）", .Meisyo3 = "本", .Kbn = 1}
        CL.Add(cx)
        cx = New CKSubItem With {.Meisyo = "かぶせる治療（型採り）", .Meisyo3 = "本", .Kbn = 1}
        CL.Add(cx)
        cx = New CKSubItem With {.Meisyo = "根の治療", .Meisyo3 = "本", .Kbn = 1}
        CL.Add(cx)
        cx = New CKSubItem With {.Meisyo = "歯を抜く治療", .Meisyo3 = "本", .Kbn = 1}
        CL.Add(cx)
        cx = New CKSubItem With {.Meisyo = "歯のないところを補う治療", .Meisyo3 = "", .HyojyunKaisu = 0, .Kbn = 1}
        CL.Add(cx)
        cx = New CKSubItem With {.Meisyo = "矯正治療", .Meisyo3 = "", .HyojyunKaisu = 0, .Kbn = 1}
        CL.Add(cx)
        cx = New CKSubItem With {.Meisyo = "その他の治療", .Meisyo3 = "", .HyojyunKaisu = 0, .Kbn = 1}
        CL.Add(cx)
        cx = New CKSubItem With {.Meisyo = "歯周病", .Kbn = 2}
        PL.Add(cx)
        cx = New CKSubItem With {.Meisyo = "縁上（歯の表面）歯石除去", .Meisyo3 = "回", .Kbn = 1}
        PL.Add(cx)
        cx = New CKSubItem With {.Meisyo = "縁下（歯ぐきの中）歯石除去", .Meisyo3 = "回", .Kbn = 1}
        PL.Add(cx)
        cx = New CKSubItem With {.Meisyo = "定期健診", .Meisyo3 = "回", .Kbn = 4}
        PL.Add(cx)

        ' Without base settings nothing below can find the data folders, so the process ends at
        ' once.
        If BS Is Nothing Then
            MessageBox.Show("初期設定を読めませんでした。" + vbCrLf +
                            "初期設定が終わっていないかデータフォルダにアクセスできません")
            System.Environment.Exit(0)
        End If

        ' A failed license check ends the process before any patient data is read.
        If gr.CheckLicense(IInfo) = False Then
            MessageBox.Show("ライセンス登録を行ってください")
            System.Environment.Exit(0)
        End If

        ' Element 0 is the program path, so parsing starts at 1. Switches match
        ' case-insensitively, so "/C" equals "/c", and each switch takes the following argument as
        ' its value: "-c 1234" sets KNo to "1234". A switch in last position has no value and is
        ' ignored.
        Dim args() As String = System.Environment.GetCommandLineArgs
        If args.Length > 1 Then
            For i As Integer = 1 To args.Length - 1
                Dim tmp As String = StrConv(args(i), VbStrConv.Lowercase)
                Select Case tmp
                    Case "-c", "/c"
                        If args.Length > i + 1 Then
                            KNo = args(i + 1)
                        End If
                    Case "-d", "/d"
                        If args.Length > i + 1 Then
                            ' CDate parses with the current culture; text it cannot read raises an
                            ' exception here.
                            Shinryobi = CDate(args(i + 1))
                        End If
                    Case Else

                End Select
            Next
        End If
        ' Without -c the window has no patient to show.
        If KNo = "" Then
            MessageBox.Show("患者が指定されていません")
            System.Environment.Exit(0)
        End If
        ' The code expects GetKanjya to return an object even for an unknown number, and
        ' recognises that case by an empty patient name.
        KI = gr.GetKanjya(KNo, False)
        If KI.KanjyaMei = "" Then
            MessageBox.Show("この患者は登録されていません")
            System.Environment.Exit(0)
        End If
        ' CP holds the exam pictures and Clinical holds the exam and plan XML files; both are
        ' created up front, and a failure is swallowed so the window still opens.
        If NFol.FolderExt(NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "CP")) = False Then
            Try
                Directory.CreateDirectory(NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "CP"))
            Catch ex As Exception

            End Try
        End If
        If NFol.FolderExt(NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "Clinical")) = False Then
            Try
                Directory.CreateDirectory(NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "Clinical"))
            Catch ex As Exception

            End Try
        End If

        ' Without this master SetKokujyoho does nothing, so picking an intraoral record then fills
        ' no KokuL rows.
        If NFil.FileExt(gr.GetBaseFolder, "Master\Koku.xml") Then
            KKMaster = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder, "Master\Koku.xml"), GetType(KokuMaster))
        Else
            KKMaster = Nothing
        End If

        If NFil.FileExt(gr.GetBaseFolder(), "Master\CK1.xml") Then
            BikoM1 = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\CK1.xml"), GetType(List(Of BikoMasterItem)))
        Else
            BikoM1 = Nothing
        End If

        If NFil.FileExt(gr.GetBaseFolder(), "Master\CK2.xml") Then
            BikoM2 = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\CK2.xml"), GetType(List(Of BikoMasterItem)))
        Else
            BikoM2 = Nothing
        End If

        If NFil.FileExt(gr.GetBaseFolder(), "Master\CK3.xml") Then
            BikoM3 = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\CK3.xml"), GetType(List(Of BikoMasterItem)))
        Else
            BikoM3 = Nothing
        End If

        ' Header line: number, name and sex, plus age and birth date only when a birth date is
        ' set.
        tKanjya.Text = KI.KaruteNo + " " + KI.KanjyaMei + " " + KI.SexName + " "
        If KI.Tanjyobi <> Nothing Then
            tKanjya.Text += CStr(KI.Nenrei) + "才(" + KI.Tanjyobi.ToString("yyyy/MM/dd") + ")"
        End If
        ' The staff line shows whichever of doctor and hygienist is set, both joined with " / "
        ' when both are set, or nothing.
        If KI.TantoIshi <> "" And KI.TantoEiseishi <> "" Then
            tTanto.Text = "担当Dr:" + KI.TantoIshi + " / 担当DH:" + KI.TantoEiseishi
        ElseIf KI.TantoIshi <> "" Then
            tTanto.Text = "担当Dr:" + KI.TantoIshi
        ElseIf KI.TantoEiseishi <> "" Then
            tTanto.Text = "担当DH:" + KI.TantoEiseishi
        Else
            tTanto.Text = ""
        End If

        ' A date not given on the command line is still Nothing here and falls back to today.
        If Shinryobi = Nothing Then Shinryobi = Today
        MakeList()
        ' An existing plan for the date is reopened; otherwise a blank plan carrying that date is
        ' shown, and it becomes a file only on save.
        CKI = (From n In CKLst Where n.Sakuseibi = Shinryobi).FirstOrDefault
        If CKI Is Nothing Then
            CKI = New CKItem
            CKI.Sakuseibi = Shinryobi
        End If
        ' Errors while filling the screen are swallowed, so the window still opens, possibly half
        ' filled.
        Try
            OpenData()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Empties all three row lists and the six picture slots; Tag holds a picture's stored file
    ''' name and Source holds its image.
    ''' </summary>
    Private Sub Clear()
        KokuL.Clear()
        CL.Clear()
        PL.Clear()
        Pic1.Tag = Nothing
        Pic1.Source = Nothing
        Pic2.Tag = Nothing
        Pic2.Source = Nothing
        Pic3.Tag = Nothing
        Pic3.Source = Nothing
        Pic4.Tag = Nothing
        Pic4.Source = Nothing
        Pic5.Tag = Nothing
        Pic5.Source = Nothing
        Pic6.Tag = Nothing
        Pic6.Source = Nothing
    End Sub
    ''' <summary>
    ''' Shows CKI on screen and ends with DataChange False, so a plan that has just been opened
    ''' counts as unchanged; a date change of the plan shown before is forgotten.
    ''' </summary>
    Private Sub OpenData()
        Clear()
        OldDate = Nothing
        ' The date is shown as text in the current culture; CmdCal and CmdDateChange read it back
        ' with CDate.
        tDate.Text = CKI.Sakuseibi
        tKBiko.Text = CKI.KBiko
        tCBiko.Text = CKI.CBiko
        tPBiko.Text = CKI.PBiko

        CKFile.ReadShishiki(CKI)
        Dim i As Integer
        ' Pictures 1 and 2 are free photos whose file names, relative to the patient folder, are
        ' stored on the plan; a picture that cannot be read leaves its slot blank.
        If CKI.Picture1 <> "" Then
            Pic1.Tag = CKI.Picture1
            Dim bm As New BitmapImage
            If Functions.ReadBitmapImageFromStream(bm, NFil.GetFullPath(gr.GetPatientFolder(KNo), CKI.Picture1)) Then
                Pic1.Source = bm
            End If
        End If
        If CKI.Picture2 <> "" Then
            Pic2.Tag = CKI.Picture2
            Dim bm As New BitmapImage
            If Functions.ReadBitmapImageFromStream(bm, NFil.GetFullPath(gr.GetPatientFolder(KNo), CKI.Picture2)) Then
                Pic2.Source = bm
            End If
        End If

        ' Each linked record is found only by its date: a KokujyohoDate formatted as yyyyMMdd
        ' gives Clinical\KOKU<yyyyMMdd>.xml and CP\KOKU<yyyyMMdd>.jpg, and the plaque, pocket and
        ' RC records follow the same rule with their own prefixes.
        If CKI.KokujyohoDate <> Nothing Then
            Kokujyoho = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetPatientFolder(KNo), "Clinical\KOKU" + CKI.KokujyohoDate.ToString("yyyyMMdd") + ".xml"),
                                                          GetType(KokuItem))
            Dim bm As New BitmapImage
            If Functions.ReadBitmapImageFromStream(bm, NFil.GetFullPath(gr.GetPatientFolder(KNo), "CP\KOKU" + CKI.KokujyohoDate.ToString("yyyyMMdd") + ".jpg")) Then
                Pic5.Source = bm
            End If
            ' Saved KokuL marks are restored only inside this branch, so a plan without an
            ' intraoral date shows no KokuL marks.
            If CKI.KokuSubItem IsNot Nothing Then
                For i = 0 To KokuL.Items.Count - 1
                    For j = 1 To 4
                        For k = 1 To 8
                            ' Tooth numbers are two digits, quadrant then position: j = 2 and k =
                            ' 3 give 23. The 32 numbers run 11–18, 21–28, 31–38 and 41–48, and
                            ' zero values mean no mark and are skipped.
                            Dim t As Integer = j * 10 + k
                            If CKI.KokuSubItem(i).S(t) > 0 Then
                                KokuL.SetHa(i, t, CKI.KokuSubItem(i).S(t))
                            End If
                        Next
                    Next
                    ' A row with a combo stores its choice index in Suryo, so -1 means nothing was
                    ' chosen; a row without one shows its total only when it is above zero, so a
                    ' stored 0 leaves the box empty.
                    If KokuL.Items(i).Cmb IsNot Nothing Then
                        If CKI.KokuSubItem(i).Suryo > -1 Then
                            KokuL.Items(i).Cmb.SelectedIndex() = CKI.KokuSubItem(i).Suryo
                        End If
                    Else
                        If CKI.KokuSubItem(i).Suryo > 0 Then
                            KokuL.Items(i).tGokei.Text = CKI.KokuSubItem(i).Suryo
                        End If
                    End If
                Next
            End If
        Else
            Kokujyoho = Nothing
        End If
        If CKI.PlaqueDate <> Nothing Then
            Plaque = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetPatientFolder(KNo), "Clinical\PLAQUE" + CKI.PlaqueDate.ToString("yyyyMMdd") + ".xml"), GetType(PlaqueItem))
            Dim bm As New BitmapImage
            If Functions.ReadBitmapImageFromStream(bm, NFil.GetFullPath(gr.GetPatientFolder(KNo), "CP\PLAQUE" + CKI.PlaqueDate.ToString("yyyyMMdd") + ".jpg")) Then
                Pic3.Source = bm
            End If

        Else
            Plaque = Nothing
        End If
        If CKI.CSubItem IsNot Nothing Then
            For i = 0 To CL.Items.Count - 1
                ' Rows beyond the length of the saved list stay blank, so a plan saved with fewer
                ' rows still opens.
                If CKI.CSubItem.Count > i Then
                    For j = 1 To 4
                        For k = 1 To 8
                            Dim t As Integer = j * 10 + k
                            If CKI.CSubItem(i).S(t) > 0 Then
                                CL.SetHa(i, t, CKI.CSubItem(i).S(t))
                            End If
                        Next
                    Next
                    If CL.Items(i).Cmb IsNot Nothing Then
                        If CKI.CSubItem(i).Suryo > -1 Then
                            CL.Items(i).Cmb.SelectedIndex() = CKI.CSubItem(i).Suryo
                        End If
                    Else
                        If CKI.CSubItem(i).Suryo > 0 Then
                            CL.Items(i).tGokei.Text = CKI.CSubItem(i).Suryo
                        End If
                    End If
                End If
            Next
        End If
        If CKI.PocketDate <> Nothing Then
            Pocket = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetPatientFolder(KNo), "Clinical\POCKET" + CKI.PocketDate.ToString("yyyyMMdd") + ".xml"), GetType(PocketItem))
            Dim bm As New BitmapImage
            If Functions.ReadBitmapImageFromStream(bm, NFil.GetFullPath(gr.GetPatientFolder(KNo), "CP\POCKET" + CKI.PocketDate.ToString("yyyyMMdd") + ".jpg")) Then
                Pic4.Source = bm
            End If
        Else
            Pocket = Nothing
        End If
        If CKI.RCDate <> Nothing Then
            RC = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetPatientFolder(KNo), "Clinical\RC" + CKI.RCDate.ToString("yyyyMMdd") + ".xml"), GetType(RCItem))
            Dim bm As New BitmapImage
            If Functions.ReadBitmapImageFromStream(bm, NFil.GetFullPath(gr.GetPatientFolder(KNo), "CP\RC" + CKI.RCDate.ToString("yyyyMMdd") + ".jpg")) Then
                Pic6.Source = bm
            End If
        Else
            RC = Nothing
        End If
        If CKI.PSubItem IsNot Nothing Then
            For i = 0 To PL.Items.Count - 1
                If CKI.PSubItem.Count > i Then
                    For j = 1 To 4
                        For k = 1 To 8
                            Dim t As Integer = j * 10 + k
                            If CKI.PSubItem(i).S(t) > 0 Then
                                PL.SetHa(i, t, CKI.PSubItem(i).S(t))
                            End If
                        Next
                    Next
                    If PL.Items(i).Cmb IsNot Nothing Then
                        If CKI.PSubItem(i).Suryo > -1 Then
                            PL.Items(i).Cmb.SelectedIndex() = CKI.PSubItem(i).Suryo
                        End If
                    Else
                        If CKI.PSubItem(i).Suryo > 0 Then
                            PL.Items(i).tGokei.Text = CKI.PSubItem(i).Suryo
                        End If
                    End If
                End If
            Next
        End If
        ' This must stay after all the filling above, because setting the remark texts raises
        ' Biko_TextChanged.
        DataChange = False
    End Sub
    ''' <summary>
    ''' Returns True when the caller may go on replacing the plan or closing: nothing changed, the
    ''' user chose No, or the save succeeded. Returns False on Cancel or on a failed save, and
    ''' callers then stop.
    ''' </summary>
    Private Function CheckAndSave() As Boolean

        If DataChange = False Then Return True
        Select Case System.Windows.MessageBox.Show("保存しますか", "", MessageBoxButton.YesNoCancel, MessageBoxImage.Question)
            Case Windows.MessageBoxResult.No
                Return True
            Case Windows.MessageBoxResult.Cancel
                Return False
            Case Windows.MessageBoxResult.Yes
                Return DataSave()
            Case Else
                Return True
        End Select
    End Function
    ''' <summary>
    ''' Rebuilds the three sub-item lists of CKI from the screen rows in row order, copies the
    ''' remarks, and writes the plan through CKFile.Save along with OldDate. On failure it returns
    ''' False and leaves DataChange and OldDate as they were, so the pending rename is kept.
    ''' </summary>
    Private Function DataSave() As Boolean
        CKI.KNo = KNo
        CKI.KokuSubItem.Clear()
        For i = 0 To KokuL.Items.Count - 1
            Dim ch As New CKSubItem
            ch.Shishiki = ""
            ' For each row, values 1–50 are copied into S and also joined into Shishiki as one
            ' string, one value after another with no separator; tooth numbers 11–48 fall in this
            ' range.
            For j = 1 To 50
                ch.Shishiki += CStr(KokuL.Items(i).Item.S(j))
                ch.S(j) = KokuL.Items(i).Item.S(j)
            Next
            ' Suryo comes from the total box, or 0 when it is empty. For a combo row it is then
            ' replaced by the selected index, so the third choice stores 2 and no choice stores
            ' -1, which is what OpenData restores.
            If KokuL.Items(i).tGokei.Text <> "" Then
                ch.Suryo = CLng(KokuL.Items(i).tGokei.Text)
            Else
                ch.Suryo = 0
            End If
            If KokuL.Items(i).Cmb IsNot Nothing Then
                ch.Meisyo = KokuL.Items(i).Cmb.SelectedItem
                ch.Suryo = CLng(KokuL.Items(i).Cmb.SelectedIndex)
            End If
            CKI.KokuSubItem.Add(ch)
        Next
        CKI.CSubItem.Clear()
        For i = 0 To CL.Items.Count - 1
            Dim ch As New CKSubItem
            ch.Shishiki = ""
            For j = 1 To 50
                ch.Shishiki += CStr(CL.Items(i).Item.S(j))
                ch.S(j) = CL.Items(i).Item.S(j)
            Next
            If CL.Items(i).tGokei.Text <> "" Then
                ch.Suryo = CLng(CL.Items(i).tGokei.Text)
            Else
                ch.Suryo = 0
            End If
            If CL.Items(i).Cmb IsNot Nothing Then
                ch.Meisyo = CL.Items(i).Cmb.SelectedItem
                ch.Suryo = CLng(CL.Items(i).Cmb.SelectedIndex)
            End If
            CKI.CSubItem.Add(ch)
        Next
        CKI.PSubItem.Clear()
        For i = 0 To PL.Items.Count - 1
            Dim ch As New CKSubItem
            ch.Shishiki = ""
            For j = 1 To 50
                ch.Shishiki += CStr(PL.Items(i).Item.S(j))
                ch.S(j) = PL.Items(i).Item.S(j)
            Next
            If PL.Items(i).tGokei.Text <> "" Then
                ch.Suryo = CLng(PL.Items(i).tGokei.Text)
            Else
                ch.Suryo = 0
            End If
            If PL.Items(i).Cmb IsNot Nothing Then
                ch.Meisyo = PL.Items(i).Cmb.SelectedItem
                ch.Suryo = CLng(PL.Items(i).Cmb.SelectedIndex)
            End If
            CKI.PSubItem.Add(ch)
        Next
        CKI.KBiko = tKBiko.Text
        CKI.CBiko = tCBiko.Text
        CKI.PBiko = tPBiko.Text
        ' OldDate is cleared only after a successful save, so a later save does not treat the plan
        ' as renamed again.
        If CKFile.Save(gr, KNo, CKI, OldDate) Then
            DataChange = False
            OldDate = Nothing
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Closing is cancelled when the user cancels the prompt or the save fails, so unsaved edits
    ''' are not dropped silently.
    ''' </summary>
    Private Sub MainWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If CheckAndSave() = False Then
            e.Cancel = True
            Exit Sub
        End If

    End Sub

    Private Sub CmdCal_Click(sender As Object, e As RoutedEventArgs) Handles CmdCal.Click
        ' The calendar receives the dates of the saved plans.
        UI.SelectedList = KL
        If CheckAndSave() = False Then Exit Sub
        UI.Owner = Me
        UI.SelectedDate = CDate(tDate.Text)
        If UI.ShowCalendar() = True Then
            ' A date without a saved plan opens a blank plan dated that day.
            CKI = (From n In CKLst Where n.Sakuseibi = UI.SelectedDate).FirstOrDefault
            If CKI Is Nothing Then
                CKI = New CKItem With {.Sakuseibi = UI.SelectedDate}
            End If
            OpenData()
            DataChange = False
        End If
    End Sub

    Private Sub CmdData_Click(sender As Object, e As RoutedEventArgs) Handles CmdData.Click
        ' There is nothing to choose when no plan has been saved; this check runs before the save
        ' prompt, against the KL built by the last MakeList.
        If KL.Count = 0 Then
            MessageBox.Show("保存済みデータはありません")
            Exit Sub
        End If
        If CheckAndSave() = False Then Exit Sub
        Dim w As New WinDateSelect
        w.Owner = Me
        ' Dates are added in KL's order, newest first.
        For Each d As Date In KL
            w.Add(d)
        Next
        If w.ShowDialog() = True Then
            CKI = (From n In CKLst Where n.Sakuseibi = w.SelectedDate).FirstOrDefault
            If CKI Is Nothing Then
                ' When no plan matches the chosen date, a blank plan dated today is opened
                ' instead.
                CKI = New CKItem With {.Sakuseibi = Today}
            End If
            OpenData()
            DataChange = False
        End If
    End Sub

    ''' <summary>
    ''' Dispatches on the button's Name, so the case labels must match the XAML names of the four
    ''' buttons.
    ''' </summary>
    Private Sub MainButton_Click(sender As Object, e As RoutedEventArgs) Handles CmdSave.Click, CmdDelete.Click,
                                                                                CmdPrint.Click, CmdDateChange.Click
        Dim b As Button = sender

        Select Case b.Name
            Case "CmdSave"
                If DataSave() = True Then
                    ' The notice's colours come from the window resources BG and BD; FindResource
                    ' raises an exception if either key is missing.
                    UI.ShowSave(FindResource("BG"), FindResource("BD"), Me)
                Else
                    MessageBox.Show("保存に失敗しました")
                End If
            Case "CmdDelete"
                ' Deleting gives no save prompt, and edits on screen are dropped along with the
                ' file.
                If MessageBox.Show("削除してもよろしいですか", "", MessageBoxButton.YesNo) = MessageBoxResult.No Then Exit Sub
                ' The plan file name is built from the plan date in the same way as the exam
                ' files: Clinical\CHIRYO_KEIKAKU<yyyyMMdd>.xml.
                Dim filen As String = Path.Combine(gr.GetPatientFolder(KNo), "Clinical\" + "CHIRYO_KEIKAKU" + CKI.Sakuseibi.ToString("yyyyMMdd") + ".xml")
                NFil.FileDelete(filen)
                gr.SetLog("ChiryoKeikaku", KI.KaruteNo, KI.KanjyaMei, "(削除)" + CKI.Sakuseibi.ToString("yyyyMMdd"))
                ' The list is reloaded so the deleted date leaves KL, and the screen then moves to
                ' today's plan or to a blank one.
                MakeList()
                tDate.Text = Today.ToString("yyyy/MM/dd")
                CKI = (From n In CKLst Where n.Sakuseibi = Today).FirstOrDefault
                If CKI Is Nothing Then
                    CKI = New CKItem With {.Sakuseibi = Today}
                End If
                OpenData()
                DataChange = False
            Case "CmdDateChange"
                UI.SelectedList = KL
                UI.Owner = Me
                UI.SelectedDate = CDate(tDate.Text)
                If UI.ShowCalendar() = True Then
                    ' KL holds Dates, so FirstOrDefault gives Nothing, the zero Date, when the
                    ' chosen date is free.
                    Dim TakenDate = (From n In KL Where n = UI.SelectedDate).FirstOrDefault
                    ' A date that already has a saved plan is refused, so the rename cannot
                    ' overwrite it. The file itself moves only on the next successful DataSave,
                    ' which deletes the OldDate file; after several changes that is the first date.
                    If TakenDate = Nothing Then
                        If OldDate = Nothing Then OldDate = CDate(tDate.Text)
                        ' Only the date changes on screen and in CKI; the rows and remarks stay as
                        ' they are.
                        tDate.Text = UI.SelectedDate
                        CKI.Sakuseibi = UI.SelectedDate
                        DataChange = True
                    Else
                        MessageBox.Show("検査データが既に存在します")
                    End If

                End If
            Case "CmdPrint"
                ' Printing needs the plaque, pocket and intraoral records; RC is optional.
                If Plaque Is Nothing Then
                    MessageBox.Show("プラークデータを選択して下さい")
                    Exit Sub
                End If
                If Pocket Is Nothing Then
                    MessageBox.Show("ポケットデータを選択して下さい")
                    Exit Sub
                End If
                If Kokujyoho Is Nothing Then
                    MessageBox.Show("口腔内情報データを選択して下さい")
                    Exit Sub
                End If
                ' Marking the plan changed forces a save, so the printout works from the files on
                ' disk. After a successful save, Print's CheckAndSave passes straight through; if
                ' the save fails, DataChange stays True and Print asks again.
                DataChange = True
                DataSave()
                Print()
        End Select
    End Sub
    ''' <summary>
    ''' Opens the print dialog for this patient with the CKPrint layout and the "CK" key, and hands
    ''' it this window so the dialog can read the plan and exam records from here.
    ''' </summary>
    Public Sub Print()
        If CheckAndSave() = False Then Exit Sub
        Dim w As New WinPrint
        w.PL.Initialize(gr, BS, GetType(CKPrint), "CK")
        w.Owner = Me
        w.MWindow = Me
        w.KI = KI
        w.gr = gr
        w.BS = BS
        w.ShowDialog()
    End Sub
    Private Sub CmdClose_Click(sender As Object, e As RoutedEventArgs) Handles CmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Each button opens UI's picture picker for this patient, filtered by a prefix (none for the
    ''' two free photos), and uses only the first picture returned; an empty or Nothing result
    ''' changes nothing.
    ''' </summary>
    Private Sub CmdPic_Click(sender As Object, e As RoutedEventArgs) Handles CmdPic1.Click,
                                                                             CmdPic2.Click,
                                                                             CmdPic3.Click,
                                                                             CmdPic4.Click,
                                                                             CmdPic5.Click,
                                                                             CmdPic6.Click
        Dim b As Button = sender

        Select Case b.Name
            Case "CmdPic1", "CmdPic2"
                Dim tmplst = UI.GetPicture(KNo, "")
                If tmplst IsNot Nothing Then
                    If tmplst.Count > 0 Then
                        Dim pI = tmplst(0)
                        DataChange = True
                        If sender Is CmdPic1 Then
                            ' The stored name comes from GetDynamicFileName, given the picked
                            ' source and the patient folder; OpenData later joins it back onto the
                            ' patient folder.
                            Pic1.Tag = Functions.GetDynamicFileName(pI.source, gr.GetPatientFolder(KNo))
                            Pic1.Source = pI.bmp
                            CKI.Picture1 = Pic1.Tag
                        Else
                            Pic2.Tag = Functions.GetDynamicFileName(pI.source, gr.GetPatientFolder(KNo))
                            Pic2.Source = pI.bmp
                            CKI.Picture2 = Pic2.Tag
                        End If
                    End If
                End If
            Case "CmdPic3"
                Dim tmplst = UI.GetPicture(KNo, "PLAQUE")
                If tmplst IsNot Nothing Then
                    If tmplst.Count > 0 Then
                        Dim pI = tmplst(0)
                        DataChange = True
                        Pic3.Tag = Functions.GetDynamicFileName(pI.source, gr.GetPatientFolder(KNo))
                        Pic3.Source = pI.bmp
                        ' The exam record is found by the picked picture's base name, so a picked
                        ' PLAQUE<yyyyMMdd>.jpg loads Clinical\PLAQUE<yyyyMMdd>.xml. Its exam date
                        ' then goes into PlaqueDate, from which OpenData rebuilds both names. If
                        ' the load gives Nothing, the picture shows but the plan keeps its old
                        ' date.
                        Plaque = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetPatientFolder(KNo), "Clinical\" + Path.GetFileNameWithoutExtension(pI.source) + ".xml"), GetType(PlaqueItem))
                        If Plaque IsNot Nothing Then
                            CKI.PlaqueDate = Plaque.Kensabi
                        End If
                    End If
                End If
            Case "CmdPic4"
                Dim tmplst = UI.GetPicture(KNo, "POCKET")
                If tmplst IsNot Nothing Then
                    If tmplst.Count > 0 Then
                        Dim pI = tmplst(0)
                        DataChange = True
                        Pic4.Tag = Functions.GetDynamicFileName(pI.source, gr.GetPatientFolder(KNo))
                        Pic4.Source = pI.bmp
                        ' The pocket record is paired with its picture in the same way as the
                        ' plaque record, and its exam date goes into PocketDate.
                        Pocket = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetPatientFolder(KNo), "Clinical\" + Path.GetFileNameWithoutExtension(pI.source) + ".xml"), GetType(PocketItem))
                        If Pocket IsNot Nothing Then
                            CKI.PocketDate = Pocket.Kensabi
                        End If
                    End If
                End If
            Case "CmdPic5"
                Dim tmplst = UI.GetPicture(KNo, "KOKU")
                If tmplst IsNot Nothing Then
                    If tmplst.Count > 0 Then
                        Dim pI = tmplst(0)
                        DataChange = True
                        Pic5.Tag = Functions.GetDynamicFileName(pI.source, gr.GetPatientFolder(KNo))
                        Pic5.Source = pI.bmp
                        ' The pairing is the same as above, but the intraoral record keeps its
                        ' date in Shinryobi rather than Kensabi.
                        Kokujyoho = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetPatientFolder(KNo), "Clinical\" + Path.GetFileNameWithoutExtension(pI.source) + ".xml"), GetType(KokuItem))
                        If Kokujyoho IsNot Nothing Then
                            CKI.KokujyohoDate = Kokujyoho.Shinryobi
                            ' Picking an intraoral record replaces every KokuL mark with marks
                            ' derived from it, so marks entered by hand are discarded.
                            KokuL.Clear()
                            SetKokujyoho()
                        End If
                    End If
                End If
            Case "CmdPic6"
                Dim tmplst = UI.GetPicture(KNo, "RC")
                If tmplst IsNot Nothing Then
                    If tmplst.Count > 0 Then
                        Dim pI = tmplst(0)
                        DataChange = True
                        Pic6.Tag = Functions.GetDynamicFileName(pI.source, gr.GetPatientFolder(KNo))
                        Pic6.Source = pI.bmp
                        ' The RC record is paired with its picture in the same way, and its exam
                        ' date goes into RCDate.
                        RC = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetPatientFolder(KNo), "Clinical\" + Path.GetFileNameWithoutExtension(pI.source) + ".xml"), GetType(RCItem))
                        If RC IsNot Nothing Then
                            CKI.RCDate = RC.Kensabi
                        End If
                    End If
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Derives KokuL marks for all 32 teeth from the intraoral record. KokuCheck looks up each code
    ''' on a tooth in KKMaster and fills a TempKK slot, and the filled slots are then written to
    ''' fixed KokuL rows. Does nothing when the record or the master is missing.
    ''' </summary>
    Private Sub SetKokujyoho()
        If Kokujyoho Is Nothing Then Exit Sub
        If KKMaster Is Nothing Then Exit Sub
        For i1 As Integer = 1 To 4
            For i2 As Integer = 1 To 8
                Dim sNo As Integer = i1 * 10 + i2
                ' Main is indexed by tooth number, 11 to 48, and the slots are cleared afresh for
                ' each tooth.
                Dim tmpKK As KokuSubItem = Kokujyoho.Main(sNo)
                For tt = 0 To 5
                    TempKK(tt) = 0
                Next
                ' The mark value is 2 for a Mode 2 tooth in positions 1–5 and 1 otherwise: tooth
                ' 24 in Mode 2 gives 24 Mod 10 = 4, so 2, while tooth 27 in Mode 2 gives 1.
                Dim mj As Integer = 1
                If tmpKK.Mode = 2 And sNo Mod 10 < 6 Then
                    mj = 2
                End If
                ' All sixteen code fields are checked, and any slot they fill gets the same value
                ' mj, so their order does not change the result for a tooth.
                KokuCheck(sNo, tmpKK.C, mj)
                KokuCheck(sNo, tmpKK.C1, mj)
                KokuCheck(sNo, tmpKK.C2, mj)
                KokuCheck(sNo, tmpKK.C3, mj)
                KokuCheck(sNo, tmpKK.C4, mj)
                KokuCheck(sNo, tmpKK.C5, mj)
                KokuCheck(sNo, tmpKK.I1, mj)
                KokuCheck(sNo, tmpKK.I2, mj)
                KokuCheck(sNo, tmpKK.I3, mj)
                KokuCheck(sNo, tmpKK.I4, mj)
                KokuCheck(sNo, tmpKK.I5, mj)
                KokuCheck(sNo, tmpKK.Imp, mj)
                KokuCheck(sNo, tmpKK.P, mj)
                KokuCheck(sNo, tmpKK.Per, mj)
                KokuCheck(sNo, tmpKK.Pul, mj)
                KokuCheck(sNo, tmpKK.WSD, mj)
                ' Position 8 in Mode 1, 4, 5 or 6 marks row 5 with 1, and Mode 7 marks row 3 with
                ' 1, whatever the codes are.
                If (tmpKK.Mode = 1 Or tmpKK.Mode = 4 Or tmpKK.Mode = 5 Or tmpKK.Mode = 6) And sNo Mod 10 = 8 Then
                    TempKK(5) = 1
                End If
                If tmpKK.Mode = 7 Then
                    TempKK(2) = 1
                End If

                ' Slots map to rows as follows: 0 to row 0, 2 to row 3, 3 to row 1, 4 to row 2 and
                ' 5 to row 5. Slot 1 is never filled, row 4 gets no marks here, and zero slots
                ' write nothing.
                If TempKK(0) > 0 Then
                    KokuL.SetHa(0, sNo, TempKK(0))
                End If
                If TempKK(2) > 0 Then
                    KokuL.SetHa(3, sNo, TempKK(2))
                End If
                If TempKK(3) > 0 Then
                    KokuL.SetHa(1, sNo, TempKK(3))
                End If
                If TempKK(4) > 0 Then
                    KokuL.SetHa(2, sNo, TempKK(4))
                End If
                If TempKK(5) > 0 Then
                    KokuL.SetHa(5, sNo, TempKK(5))
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Sets one TempKK slot to value according to the TokuteiKbn of the master item with ID bid: 3
    ''' to slot 0, 5 to slot 2, 6 or 7 to slot 3, and 8 to slot 4; other classes change nothing. A
    ''' bid of 0 means no code, and an ID missing from the master is ignored. KKMaster must not be
    ''' Nothing; SetKokujyoho checks that before calling.
    ''' </summary>
    Public Sub KokuCheck(ByVal sNo As Integer, ByVal bid As Integer, ByVal value As Integer)
        Dim km As KokuMasterItem
        Dim kbid As Integer = bid
        If kbid = 0 Then Exit Sub
        km = (From n In KKMaster.Items Where n.ID = kbid).FirstOrDefault
        If km Is Nothing Then Exit Sub
        Select Case km.TokuteiKbn
            Case 3
                TempKK(0) = value
            Case 5
                TempKK(2) = value
            Case 6, 7
                TempKK(3) = value
            Case 8
                TempKK(4) = value
        End Select
    End Sub

    ''' <summary>
    ''' Remarks typed or chosen mark the plan changed; OpenData clears the mark after filling them.
    ''' </summary>
    Private Sub Biko_TextChanged(sender As Object, e As TextChangedEventArgs) Handles tKBiko.TextChanged, tCBiko.TextChanged, tPBiko.TextChanged
        DataChange = True
    End Sub

    ''' <summary>
    ''' The dialog gets the first remark master (Nothing when CK1.xml was missing) and the current
    ''' text; on OK the text is replaced, which marks the plan changed through Biko_TextChanged.
    ''' </summary>
    Private Sub CmdB1_Click(sender As Object, e As RoutedEventArgs) Handles CmdB1.Click
        Dim w As New WinBikoSelect
        w.BM = BikoM1
        w.Title = "備考選択"
        w.BikoString = tKBiko.Text
        w.Owner = Me
        If w.ShowDialog() = True Then
            tKBiko.Text = w.BikoString
        End If
    End Sub

    ''' <summary>
    ''' Works like CmdB1, for the second remark box and the CK2.xml master.
    ''' </summary>
    Private Sub CmdB2_Click(sender As Object, e As RoutedEventArgs) Handles CmdB2.Click
        Dim w As New WinBikoSelect
        w.BM = BikoM2
        w.Title = "備考選択"
        w.BikoString = tCBiko.Text
        w.Owner = Me
        If w.ShowDialog() = True Then
            tCBiko.Text = w.BikoString
        End If
    End Sub

    ''' <summary>
    ''' Works like CmdB1, for the third remark box and the CK3.xml master.
    ''' </summary>
    Private Sub CmdB3_Click(sender As Object, e As RoutedEventArgs) Handles CmdB3.Click
        Dim w As New WinBikoSelect
        w.BM = BikoM3
        w.Title = "備考選択"
        w.BikoString = tPBiko.Text
        w.Owner = Me
        If w.ShowDialog() = True Then
            tPBiko.Text = w.BikoString
        End If
    End Sub

End Class
