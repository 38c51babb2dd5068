' Converts records from an older database folder into per-patient XML files and shared master XML
' lists, and recompresses image files before conversion. Check runs first: it opens a new numbered
' log and validates the chosen folder. It also runs an external tool with that folder written into
' the registry, and reloads the staff and patient lookups. Prepare calls Check and then re-saves
' images; Plaque relies on the log, NDFolder and the lookups that Check fills, and Finish closes
' the log. Save failures are written to Log and set ErrFlg instead of stopping the run, and Finish
' offers to open the log when ErrFlg is set.
Imports System.Text

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

#Region "プラーク"
    ''' <summary>
    ''' Merges the three plaque master lists when converting every patient, then writes one XML file
    ''' per plaque record for the patient and exam date found in the PLAQUE table.
    ''' </summary>
    Private Sub Plaque()
        ' When the loader returns Nothing for a master file, it is replaced by an empty list, so
        ' the merge below starts from nothing and writes a complete new file.
        Dim BList As List(Of BikoMasterItem) = DirectCast(GlobalRegistry.NXmlClass.LoadXmlClass(IO.Path.Combine(gr.GetBaseFolder, "Master\PlaqueBiko.xml"), GetType(List(Of BikoMasterItem))), List(Of BikoMasterItem))
        If BList Is Nothing Then BList = New List(Of BikoMasterItem)
        Dim SList As List(Of BikoMasterItem) = DirectCast(GlobalRegistry.NXmlClass.LoadXmlClass(IO.Path.Combine(gr.GetBaseFolder, "Master\PlaqueShido.xml"), GetType(List(Of BikoMasterItem))), List(Of BikoMasterItem))
        If SList Is Nothing Then SList = New List(Of BikoMasterItem)
        Dim TList As List(Of BikoMasterItem) = DirectCast(GlobalRegistry.NXmlClass.LoadXmlClass(IO.Path.Combine(gr.GetBaseFolder, "Master\PlaqueTitle.xml"), GetType(List(Of BikoMasterItem))), List(Of BikoMasterItem))
        If TList Is Nothing Then TList = New List(Of BikoMasterItem)

        Using db As New NOleDb("provider=microsoft.jet.oledb.4.0;data source=" + IO.Path.Combine(NDFolder, "PP.mdb"))
            Dim dt As DataTable
            ' Masters are merged only on a full conversion; when KanjyaCode names a single patient
            ' this block is skipped and only that patient's records are converted.
            If KanjyaCode = 0 Then
                dt = db.GetDataTable("SELECT * FROM PLAQUE_BIKO WHERE MUKO_FLG = 0 ORDER BY SORT_NO ")
                Dim chg As Boolean = False
                If dt IsNot Nothing Then
                    For Each dr As DataRow In dt.Rows
                        ' Meisyo is the merge key: a database row whose name is already in the
                        ' list is skipped, so existing entries keep their Biko and DFlg and a
                        ' rerun adds no duplicates. New names are appended in SORT_NO order.
                        Dim e = From f In BList Where f.Meisyo = NGetSqlObject.SetString(dr.Item("MEISYO"))
                        If e.FirstOrDefault Is Nothing Then
                            Dim g As New BikoMasterItem
                            g.Meisyo = NGetSqlObject.SetString(dr.Item("MEISYO"))
                            g.Biko = NGetSqlObject.SetString(dr.Item("BIKO"))
                            ' Only a D_FLG of 1 gives True; any other value gives False.
                            If NGetSqlObject.SetInteger(dr.Item("D_FLG")) = 1 Then
                                g.DFlg = True
                            Else
                                g.DFlg = False
                            End If
                            BList.Add(g)
                            chg = True
                        End If
                    Next

                    ' The file is rewritten only when at least one item was added. A save failure
                    ' is logged and flagged, but the merge of the next master still runs.
                    If chg Then
                        If Not GlobalRegistry.NXmlClass.SaveXmlClass(IO.Path.Combine(gr.GetBaseFolder, "Master\PlaqueBiko.xml"), DirectCast(BList, List(Of BikoMasterItem)), GetType(List(Of BikoMasterItem)), False) Then
                            Log.WriteLine("プラーク備考マスタを保存できませんでした")
                            ErrFlg = True
                        End If
                    End If
                End If

                ' The guidance master is merged the same way, with SHIDO_NAIYO stored as Biko and
                ' DFlg left at its default.
                dt = db.GetDataTable("SELECT * FROM SHIDO WHERE MUKO_FLG = 0 ORDER BY SORT_NO ")
                If dt IsNot Nothing Then
                    chg = False
                    For Each dr As DataRow In dt.Rows
                        Dim e = From f In SList Where f.Meisyo = NGetSqlObject.SetString(dr.Item("MEISYO"))
                        If e.FirstOrDefault Is Nothing Then
                            Dim g As New BikoMasterItem
                            g.Meisyo = NGetSqlObject.SetString(dr.Item("MEISYO"))
                            g.Biko = NGetSqlObject.SetString(dr.Item("SHIDO_NAIYO"))
                            SList.Add(g)
                            chg = True
                        End If
                    Next
                    If chg Then
                        If Not GlobalRegistry.NXmlClass.SaveXmlClass(IO.Path.Combine(gr.GetBaseFolder, "Master\PlaqueShido.xml"), DirectCast(SList, List(Of BikoMasterItem)), GetType(List(Of BikoMasterItem)), False) Then
                            Log.WriteLine("プラーク指導マスタを保存できませんでした")
                            ErrFlg = True
                        End If
                    End If
                End If

                ' Print titles keep only the name; Biko and DFlg are not filled.
                dt = db.GetDataTable("SELECT * FROM PLAQUE_TITLE WHERE MUKO_FLG = 0 ORDER BY SORT_NO ")
                If dt IsNot Nothing Then
                    chg = False
                    For Each dr As DataRow In dt.Rows
                        Dim e = From f In TList Where f.Meisyo = NGetSqlObject.SetString(dr.Item("MEISYO"))
                        If e.FirstOrDefault Is Nothing Then
                            Dim g As New BikoMasterItem
                            g.Meisyo = NGetSqlObject.SetString(dr.Item("MEISYO"))
                            TList.Add(g)
                            chg = True
                        End If
                    Next
                    If chg Then
                        If Not GlobalRegistry.NXmlClass.SaveXmlClass(IO.Path.Combine(gr.GetBaseFolder, "Master\PlaqueTitle.xml"), DirectCast(TList, List(Of BikoMasterItem)), GetType(List(Of BikoMasterItem)), False) Then
                            Log.WriteLine("プラーク印刷タイトルマスタを保存できませんでした")
                            ErrFlg = True
                        End If
                    End If
                End If
            End If

            LblStatus.Text = "プラークデータをコンバート中です"
            If KanjyaCode = 0 Then
                dt = db.GetDataTable("SELECT * FROM PLAQUE WHERE MUKO_FLG = 0 ")
            Else
                ' The patient number is appended to the query as digits, narrowing the records to
                ' that patient.
                dt = db.GetDataTable("SELECT * FROM PLAQUE WHERE MUKO_FLG = 0 AND KANJYA_NO = " & CStr(KanjyaCode))
            End If

            If dt IsNot Nothing Then
                ' The maximum is one more than the row count, so the bar never fills inside the
                ' loop; Finish sets it to Maximum. Rows skipped for an unknown patient do not
                ' advance it.
                PB.Maximum = dt.Rows.Count + 1
                PB.Value = 0

                For Each dr As DataRow In dt.Rows
                    Dim item As New PlaqueItem
                    ' The old patient number is mapped to a chart number through KanjyaList, which
                    ' Check fills. A row with no match is skipped without a log entry or ErrFlg.
                    Dim ID As String = GetKanjya(NGetSqlObject.SetInteger(dr.Item("KANJYA_NO")))
                    If ID = "" Then
                        Continue For
                    Else
                        item.KNo = ID
                        ' PMODE 0 selects OLeary; every other value selects Tsuho.
                        If NGetSqlObject.SetInteger(dr.Item("PMODE")) = 0 Then
                            item.PMode = PlaqueModeEnum.OLeary
                        Else
                            item.PMode = PlaqueModeEnum.Tsuho
                        End If
                        ' Slot 0 is left empty, and the five PLAQUE columns fill slots 1 to 5.
                        item.PlaqueSave(0) = ""
                        item.PlaqueSave(1) = NGetSqlObject.SetString(dr.Item("PLAQUE1"))
                        item.PlaqueSave(2) = NGetSqlObject.SetString(dr.Item("PLAQUE2"))
                        item.PlaqueSave(3) = NGetSqlObject.SetString(dr.Item("PLAQUE3"))
                        item.PlaqueSave(4) = NGetSqlObject.SetString(dr.Item("PLAQUE4"))
                        item.PlaqueSave(5) = NGetSqlObject.SetString(dr.Item("PLAQUE5"))

                        Dim k2 As String = ""
                        Dim k As String = NGetSqlObject.SetString(dr.Item("KENSASHI"))
                        Dim s As String = NGetSqlObject.SetString(dr.Item("SHISHIKI"))
                        ' Fifty positions are read from both strings. A position beyond the end
                        ' of a shorter or empty value counts as not "1". KENSASHI wins
                        ' over SHISHIKI: with k = "10…" and s = "11…", k2 starts "32…".
                        For K1 As Integer = 0 To 49
                            If Mid(k, K1 + 1, 1) = "1" Then
                                k2 = k2 & "3"
                            ElseIf Mid(s, K1 + 1, 1) = "1" Then
                                k2 = k2 & "2"
                            Else
                                k2 = k2 & "1"
                            End If
                        Next
                        ' k2 always holds exactly fifty characters, each "1", "2" or "3".
                        item.KensashiSave = k2
                        item.AllCount = NGetSqlObject.SetInteger(dr.Item("TAISYO_MEN"))
                        item.CheckCount = NGetSqlObject.SetInteger(dr.Item("CHECK_MEN"))
                        item.ToothCount = NGetSqlObject.SetInteger(dr.Item("TAISYO_SHI"))

                        item.Pcr = NGetSqlObject.SetInteger(dr.Item("PSCORE"))
                        item.Kensabi = NGetSqlObject.SetDate(dr.Item("SHINRYOBI"))
                        item.StartTime = NGetSqlObject.SetDate(dr.Item("STIME"))
                        item.EndTime = NGetSqlObject.SetDate(dr.Item("ETIME"))
                        ' Kbn 1 searches doctors only, while Kbn 0 for PERSON searches doctors
                        ' first and then hygienists. An unknown ID stores an empty string.
                        item.TantoIshi = GetTanto(1, NGetSqlObject.SetInteger(dr.Item("TANTO_ISHI")))
                        item.TantoEiseishi = GetTanto(0, NGetSqlObject.SetInteger(dr.Item("PERSON")))
                        item.Biko = NGetSqlObject.SetString(dr.Item("BIKO"))
                        item.Shido = NGetSqlObject.SetString(dr.Item("SHIDO_NAIYO"))

                        ' Only a GRAPH_FLG of 1 sets NotGraphFlg.
                        If NGetSqlObject.SetInteger(dr.Item("GRAPH_FLG")) = 1 Then
                            item.NotGraphFlg = True
                        Else
                            item.NotGraphFlg = False
                        End If

                        ' The file name carries the exam date as yyyyMMdd, so two records for the
                        ' same patient and day share one path and the later one overwrites the
                        ' earlier.
                        Dim xmlpath As String = IO.Path.Combine(gr.GetPatientFolder(ID), "Clinical\PLAQUE" & item.Kensabi.ToString("yyyyMMdd") & ".xml")

                        ' A failed save is logged only when the chart number is found in KLst;
                        ' otherwise the failure leaves no log entry and does not set ErrFlg.
                        If Not GlobalRegistry.NXmlClass.SaveXmlClass(xmlpath, item, GetType(PlaqueItem), False) Then
                            Dim f = From g1 In KLst Where g1.KaruteNo = ID
                            Dim Item2 As KanjyaItem = f.FirstOrDefault
                            If Not Item2 Is Nothing Then
                                Dim sb As New System.Text.StringBuilder
                                sb.Append("（プラーク）")
                                sb.Append(Item2.KanjyaMei)
                                sb.Append("(")
                                sb.Append(Item2.KaruteNo)
                                sb.Append(")の")
                                sb.Append(item.Kensabi.ToString("yyyy/MM/dd"))
                                sb.Append("データを保存できませんでした")
                                Log.WriteLine(sb.ToString)
                                ErrFlg = True
                            End If
                        Else
                            Dim ff As New IO.FileInfo(xmlpath)
                            ' The file's last write time is set to the exam date rather than the
                            ' conversion time.
                            ff.LastWriteTime = item.Kensabi
                        End If
                        PB.Value += 1
                        ' DoEvents lets the form repaint the bar and status during the long loop.
                        Application.DoEvents()
                    End If
                Next

            End If


            ' The connection is closed explicitly before Using disposes the wrapper.
            db.CloseConnection()
        End Using

    End Sub
#End Region

#Region "画像ファイル圧縮"
    ''' <summary>
    ''' Clears ErrFlg, runs Check (log, folder, registry tool, lookups), then re-saves images under
    ''' DATA and FACE whose format is not in the accepted set. Returns False when Check fails or
    ''' when too many files fail.
    ''' </summary>
    Private Function Prepare() As Boolean
        ErrFlg = False

        If Not Check(False) Then
            Return False
        End If
        Me.Enabled = False

        Dim E As String = ""

        LblStatus.Text = "写真データを圧縮中です"
        If NFol.FolderExt(NFil.GetFullPath(NDFolder, "DATA")) Then
            Dim dir As New System.IO.DirectoryInfo(NFil.GetFullPath(NDFolder, "DATA"))
            Dim FList As New List(Of System.IO.FileInfo)
            ' Files are gathered into a list first so the bar's maximum is known before any file
            ' is converted.
            For Each fi As System.IO.FileInfo In dir.GetFiles("*.jpg", System.IO.SearchOption.AllDirectories)
                Try
                    FList.Add(fi)
                Catch ex As Exception

                End Try
            Next
            PB.Maximum = FList.Count + 1
            PB.Value = 0

            Dim cnt As Integer = 0

            For Each fi As System.IO.FileInfo In FList
                Dim K As String = ""
                Try
                    K = fi.FullName
                    ' DATA files are skipped when under 10 bytes, when the name starts with
                    ' "Thum", or when the base name is longer than six characters.
                    If fi.Length < 10 Then
                        Continue For
                    End If
                    If fi.Name.Substring(0, 4) = "Thum" Then
                        Continue For
                    End If
                    If IO.Path.GetFileNameWithoutExtension(fi.Name).Length > 6 Then
                        Continue For
                    End If
                    ' The format is read from the header without loading pixels. Only images in
                    ' neither listed format are loaded and saved as JPEG over the same path, so
                    ' the file name and extension stay as they were.
                    Using c As Leadtools.Codecs.CodecsImageInfo = codec.GetInformation(fi.FullName, False)

                        If Not c.Format = Leadtools.RasterImageFormat.Jpeg And Not c.Format = CType(98, Leadtools.RasterImageFormat) Then
                            Using oImg As Leadtools.RasterImage = codec.Load(fi.FullName)
                                codec.Save(oImg, fi.FullName, Leadtools.RasterImageFormat.Jpeg, 24)
                            End Using
                        End If
                    End Using
                Catch ex As Exception
                    ' Each failure appends the path and message to E. On the sixth failure (cnt >
                    ' 5), unless ChkError is checked, E is copied to the clipboard if possible and
                    ' shown, and Prepare returns False.
                    E = E & "ファイルコンバートに失敗しました" & vbNewLine & "ファイル名：" & K & vbNewLine & ex.Message.ToString & vbNewLine
                    cnt += 1
                    If cnt > 5 And ChkError.Checked = False Then
                        E = E & "エラーが多いためコンバート処理を中止しました。サポートセンターまでお問い合わせください。" & vbNewLine
                        Try
                            Clipboard.SetText(E)
                        Catch ex2 As Exception

                        End Try
                        MessageBox.Show(E)
                        Return False
                    End If
                End Try
                PB.Value += 1
                Application.DoEvents()
            Next
            ' The bar is filled at the end of the pass, whatever count was reached.
            PB.Value = PB.Maximum
        End If

        ' FACE .tif files get the same conversion without the size and name filters. Their failure
        ' counter starts again at zero, while E keeps the DATA messages.
        If NFol.FolderExt(NFil.GetFullPath(NDFolder, "FACE")) Then
            Dim dir As New System.IO.DirectoryInfo(NFil.GetFullPath(NDFolder, "FACE"))
            Dim FList As New List(Of System.IO.FileInfo)
            For Each fi As System.IO.FileInfo In dir.GetFiles("*.tif", System.IO.SearchOption.AllDirectories)
                Try
                    FList.Add(fi)
                Catch ex As Exception

                End Try
            Next
            PB.Maximum = FList.Count + 1
            PB.Value = 0

            Dim cnt As Integer = 0

            For Each fi As System.IO.FileInfo In FList
                Dim K As String = ""
                Try
                    K = fi.FullName
                    Using c As Leadtools.Codecs.CodecsImageInfo = codec.GetInformation(K, False)
                        If Not c.Format = Leadtools.RasterImageFormat.Jpeg And Not c.Format = CType(98, Leadtools.RasterImageFormat) Then
                            Using oImg As Leadtools.RasterImage = codec.Load(fi.FullName)
                                codec.Save(oImg, fi.FullName, Leadtools.RasterImageFormat.Jpeg, 24)
                            End Using
                        End If
                    End Using

                Catch ex As Exception
                    E = E & "ファイルコンバートに失敗しました" & vbNewLine & "ファイル名：" & K & vbNewLine & ex.Message.ToString & vbNewLine
                    cnt += 1
                    If cnt > 5 And ChkError.Checked = False Then
                        E = E & "エラーが多いためコンバート処理を中止しました。サポートセンターまでお問い合わせください。" & vbNewLine
                        Try
                            Clipboard.SetText(E)
                        Catch ex2 As Exception

                        End Try
                        MessageBox.Show(E)
                        Return False
                    End If
                End Try
                PB.Value += 1
                Application.DoEvents()
            Next
            PB.Value = PB.Maximum
        End If

        ' Prepare re-enables the form itself here, although Check disabled it.
        Me.Enabled = True

        Return True
    End Function
#End Region

#Region "各種チェック"
    ''' <summary>
    ''' Opens the log, validates the folder typed in tNDF, runs the external tool, and reloads
    ''' lookups unless NoKanjyaImport is True. On success it leaves the form disabled for the
    ''' caller; Finish re-enables it.
    ''' </summary>
    Private Function Check(Optional ByVal NoKanjyaImport As Boolean = False) As Boolean
        ' A failure to create the log folder is ignored here; the StreamWriter below then fails
        ' and the check ends with a message.
        If NFol.FolderExt(NFil.GetFullPath(gr.GetBaseFolder, "LOG\CONVERT")) = False Then
            Try
                IO.Directory.CreateDirectory(NFil.GetFullPath(gr.GetBaseFolder, "LOG\CONVERT"))
            Catch ex As Exception

            End Try
        End If

        ' The first unused number for today is taken: if the files ending -1 and -2 exist, the one
        ' ending -3 is created.
        Dim ln As Integer = 1
        Try
            While True
                LogFileName = NFil.GetFullPath(gr.GetBaseFolder, "LOG\CONVERT\" & Today.ToString("yyyyMMdd") & "-" & CStr(ln) & ".txt")
                If NFil.FileExt(LogFileName) = False Then
                    Log = New System.IO.StreamWriter(LogFileName)
                    Exit While
                End If
                ln += 1
            End While
        Catch ex As Exception
            MessageBox.Show("ログファイルを開けませんでした")
            Return False
        End Try


        ' A folder is accepted only when it exists and contains IIN.mdb; only then is NDFolder
        ' set.
        If NFol.FolderExt(tNDF.Text) Then
            If NFil.FileExt(tNDF.Text, "IIN.mdb") Then
                NDFolder = tNDF.Text
            Else
                MessageBox.Show("達人プラスデータフォルダではありません")
                Return False
            End If
        Else
            MessageBox.Show("達人プラスデータフォルダではありません")
            Return False
        End If

        Dim D As String = ""
        ' The previous Folder value is read, replaced by the chosen folder while MDB.exe runs
        ' hidden (waiting up to 60000 ms), and then restored. When no previous value existed, the
        ' new one stays.
        Using rk As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\Cyvinex\NDF")
            If rk IsNot Nothing Then
                D = CStr(rk.GetValue("Folder", ""))
                rk.SetValue("Folder", tNDF.Text, Microsoft.Win32.RegistryValueKind.String)
                Shell(NFil.GetFullPath(gr.GetApplicationFolder, "MDB.exe"), AppWinStyle.Hide, True, 60000)
                If D <> "" Then
                    rk.SetValue("Folder", D, Microsoft.Win32.RegistryValueKind.String)
                End If
                rk.Close()
            Else
                ' CreateSubKey returning Nothing is treated as a lack of permission and ends the
                ' check.
                MessageBox.Show("コンバートに必要な権限が足りません")
                Return False
            End If
        End Using

        ' The patient lists are cleared and reloaded only on a full conversion; a single patient's
        ' run reloads the staff alone. Staff are imported before patients, and either failure ends
        ' the check.
        If NoKanjyaImport = False And KanjyaCode = 0 Then
            Ishi.Clear()
            Eiseishi.Clear()
            KanjyaList.Clear()
            KLst.Clear()

            If TantoImport() = False Then Return False

            If KanjyaConvert() = False Then Return False
        ElseIf NoKanjyaImport = False Then
            Ishi.Clear()
            Eiseishi.Clear()
            If TantoImport() = False Then Return False
        End If

        Me.Enabled = False

        Return True
    End Function

    ''' <summary>
    ''' Resets the status and bar, closes the log, and shows a completion message chosen by
    ''' KCheckFlg. When ErrFlg is set it offers to open the log with the program registered for it.
    ''' </summary>
    Private Sub Finish(Optional ByVal KCheckFlg As Boolean = False)
        LblStatus.Text = ""
        PB.Value = PB.Maximum
        If Log IsNot Nothing Then
            Log.Close()
            Log.Dispose()
        End If

        If KCheckFlg = True Then
            MessageBox.Show("患者チェックが終了しました")
        Else
            MessageBox.Show("データコンバートが終了しました")
            MessageBox.Show("データユーティリティより「検査画像の復元を行ってください」", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        If ErrFlg = True Then
            If MessageBox.Show("エラーが発生しています。ログファイルを開きますか", "", MessageBoxButtons.YesNo, MessageBoxIcon.Error) = DialogResult.Yes Then
                System.Diagnostics.Process.Start(LogFileName)
            End If
        End If

        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' A value of zero or less gives "#000". Otherwise the value is read as an OLE color, whose low
    ''' byte is red, and returned in HTML form.
    ''' </summary>
    Private Function GetColor(ByVal Ln As Long) As String
        Dim l2 As Long = Ln
        If Ln <= 0 Then
            Return "#000"
        End If
        Return System.Drawing.ColorTranslator.ToHtml(System.Drawing.ColorTranslator.FromOle(CInt(Ln)))
    End Function

    ''' <summary>
    ''' Returns True only when the PICTURE_PREPARE value is 1. Otherwise, including when the key
    ''' cannot be opened, it asks the user to run the preparation first and returns False.
    ''' </summary>
    Private Function CheckPrepare() As Boolean
        Using rk As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\Cyvinex\DE\Convert")
            If rk IsNot Nothing Then
                If rk.GetValue("PICTURE_PREPARE", 0) = 1 Then
                    Return True
                Else
                    rk.Close()
                End If
            End If
        End Using
        MessageBox.Show("先に事前準備を行ってください" & vbNewLine & "写真管理のデータ量によって一晩掛かることもあります。")
        Return False
    End Function

    ''' <summary>
    ''' Kbn 1 searches doctors, Kbn 2 hygienists, and Kbn 0 both with doctors first. Any other Kbn,
    ''' or an ID found nowhere, gives an empty string.
    ''' </summary>
    Private Function GetTanto(ByVal Kbn As Integer, ByVal ID As Integer) As String
        If Ishi IsNot Nothing AndAlso (Kbn = 1 Or Kbn = 0) Then
            If Ishi.ContainsKey(ID) Then
                Return Ishi(ID)
            End If
        End If
        If Eiseishi IsNot Nothing AndAlso (Kbn = 2 Or Kbn = 0) Then
            If Eiseishi.ContainsKey(ID) Then
                Return Eiseishi(ID)
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Returns the chart number for an old patient number, or an empty string, which Plaque treats
    ''' as "skip this row".
    ''' </summary>
    Private Function GetKanjya(ByVal ID As Integer) As String
        If KanjyaList IsNot Nothing Then
            If KanjyaList.ContainsKey(ID) Then
                Return KanjyaList(ID)
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Returns the entry stored for ID in FusenLst, or an empty string when the list is Nothing or
    ''' the ID is absent.
    ''' </summary>
    Private Function GetFusen(ByVal ID As Integer) As String
        If FusenLst IsNot Nothing Then
            If FusenLst.ContainsKey(ID) Then
                Return FusenLst(ID)
            End If
        End If
        Return ""
    End Function


    ''' <summary>
    ''' True when BS.Tantosya has an entry whose Meisyo exactly equals Meisyo with the matching
    ''' kind: Kbn 1 for Dr, Kbn 2 for Dh. Any other Kbn returns False.
    ''' </summary>
    Private Function CheckEXTTanto(ByVal Kbn As Integer, ByVal Meisyo As String) As Boolean
        For Each Item As TantosyaItem In BS.Tantosya
            If Kbn = 1 AndAlso Item.Kbn = TantosyaEnum.Dr AndAlso Meisyo = Item.Meisyo Then
                Return True
            End If
            If Kbn = 2 AndAlso Item.Kbn = TantosyaEnum.Dh AndAlso Meisyo = Item.Meisyo Then
                Return True
            End If
        Next
        Return False
    End Function

#End Region

    ''' <summary>
    ''' Writes a save failure for a photo record to the log and sets ErrFlg, but only when the chart
    ''' number is found in KLst.
    ''' </summary>
    Private Sub PictureError(ByVal ii As ImageInfomation, ByVal KNo As String)
        Dim f = From g1 In KLst Where g1.KaruteNo = KNo
        Dim Item2 As KanjyaItem = f.FirstOrDefault
        If Not Item2 Is Nothing Then
            Dim sb As New System.Text.StringBuilder
            sb.Append("（写真管理）")
            sb.Append(Item2.KanjyaMei)
            sb.Append("(")
            sb.Append(Item2.KaruteNo)
            sb.Append(")の")
            sb.Append(ii.ImageDate.ToString("yyyy/MM/dd"))
            sb.Append("  ")
            sb.Append(ii.ID)
            sb.Append("データを保存できませんでした")
            Log.WriteLine(sb.ToString)
            ErrFlg = True
        End If
    End Sub

End Class
