' Converts oral-examination data from the Jet database Shiga.mdb in NDFolder into the
' application's XML masters and per-patient clinical files, as one region of the partial FrmMain
' form. Koku first loads four master files from the base folder's Master directory. It appends any
' rows from the TITLE, BIKO, SYUSO/SYOJYO and BYOMEI tables that are not already present, then
' saves each master back. While reading BYOMEI it fills a dictionary from the old two-part code to
' the new master ID, and the later SHIGA pass reads that dictionary, so the BYOMEI step must run
' before it. Each SHIGA row then becomes a KokuItem file under the patient's folder, and the
' patient's stored per-position state string is rewritten; save failures are logged and raise the
' shared ErrFlg instead of stopping the run.
Imports Leadtools
Imports Leadtools.Codecs
Imports System.Data.OleDb
Imports System.Text
Imports BaseSetting
Imports System.IO

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

#Region "口腔内"
    ''' <summary>
    ''' Runs the whole conversion in one pass and returns True whenever it reaches the end. Callers
    ''' learn of partial failures only through ErrFlg and the log, while exceptions from the
    ''' database calls or Dictionary.Add are not caught here and propagate to the caller.
    ''' </summary>
    Private Function Koku() As Boolean
        Dim MYLIST_N As New List(Of BikoMasterItem)
        ' Shared "something was added" flag; it decides whether a master is written back, and is
        ' reset before most sections.
        Dim MYLIST_N_UPDATE As Boolean = False
        Dim TitleMaster As New List(Of BikoMasterItem)
        Dim SyusoMaster As New List(Of BikoMasterItem)

        ' LoadXmlClass may yield Nothing, which is replaced with an empty list just below, so a
        ' first run starts from empty masters and later runs only append to them.
        MYLIST_N = CType(GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(gr.GetBaseFolder(), "Master\KokuBiko.xml"), GetType(List(Of BikoMasterItem))), List(Of BikoMasterItem))
        TitleMaster = CType(GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(gr.GetBaseFolder(), "Master\KokuTitle.xml"), GetType(List(Of BikoMasterItem))), List(Of BikoMasterItem))
        SyusoMaster = CType(GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(gr.GetBaseFolder(), "Master\KokuSyuso.xml"), GetType(List(Of BikoMasterItem))), List(Of BikoMasterItem))
        If MYLIST_N Is Nothing Then
            MYLIST_N = New List(Of BikoMasterItem)
        End If
        If TitleMaster Is Nothing Then
            TitleMaster = New List(Of BikoMasterItem)
        End If
        If SyusoMaster Is Nothing Then
            SyusoMaster = New List(Of BikoMasterItem)
        End If

        ' MaxID from this stored master is where numbering of new items continues, so IDs handed
        ' out in earlier runs stay as they are; Items is defaulted as well, because a loaded
        ' master may carry no item list.
        Dim KokuMaster As KokuMaster = CType(GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(gr.GetBaseFolder(), "Master\Koku.xml"), GetType(KokuMaster)), KokuMaster)
        If KokuMaster Is Nothing Then
            KokuMaster = New KokuMaster
        End If
        If KokuMaster.Items Is Nothing Then KokuMaster.Items = New List(Of KokuMasterItem)

        ' Maps the old code, the string concatenation of HOSHIKI_KBN and BYOMEI_ID (for example 5
        ' and 3 give "53"), to the master ID. It is filled for every BYOMEI row, new or already
        ' known, and read in the SHIGA pass with a one-digit class prefix followed by a single
        ' chart digit.
        Dim KokuCod As New Dictionary(Of String, Integer)

        Using Ndb As New NOleDb("provider=microsoft.jet.oledb.4.0;data source=" & Path.Combine(NDFolder, "Shiga.mdb"))

            LblStatus.Text = "口腔内情報データをコンバート中です"

            Dim dt As DataTable = Nothing

            'タイトル

            dt = Ndb.GetDataTable("SELECT * FROM TITLE WHERE MUKO_FLG = 0 ORDER BY SORT_NO ")
            ' Rows flagged MUKO_FLG are excluded by the query; the rest arrive in SORT_NO order,
            ' which becomes their order of appearance in the list.
            MYLIST_N_UPDATE = False
            If dt IsNot Nothing Then
                For Each dr As DataRow In dt.Rows
                    ' Matching is by Meisyo only, and the query runs against the live list, so two
                    ' source rows with the same name add a single item and an existing name is
                    ' never updated from the source.
                    Dim DATA = From c As BikoMasterItem In TitleMaster
                               Where c.Meisyo = NGetSqlObject.SetString(dr("MEISYO"))
                               Select c

                    If DATA.FirstOrDefault Is Nothing Then
                        Dim Item As New BikoMasterItem
                        Item.Meisyo = NGetSqlObject.SetString(dr("MEISYO"))
                        TitleMaster.Add(Item)
                        MYLIST_N_UPDATE = True
                    End If
                Next

                ' The file is rewritten only when at least one title was appended.
                If MYLIST_N_UPDATE Then
                    If GlobalRegistry.NXmlClass.SaveXmlClass(Path.Combine(gr.GetBaseFolder, "Master\KokuTitle.xml"), TitleMaster, GetType(List(Of BikoMasterItem)), False) = False Then
                        Log.WriteLine("口腔内情報印刷物タイトルマスタを保存できませんでした")
                        ErrFlg = True
                    End If
                End If
            End If

            MYLIST_N_UPDATE = False

            '口腔内情報備考
            dt = Ndb.GetDataTable("SELECT * FROM BIKO WHERE MUKO_FLG = 0 ORDER BY SORT_NO ")
            If dt IsNot Nothing Then
                For Each dr As DataRow In dt.Rows
                    ' Same name-only merge as the titles; the BIKO text is copied only for newly
                    ' added names, never onto existing entries.
                    Dim DATA = From c As BikoMasterItem In MYLIST_N
                               Where c.Meisyo = NGetSqlObject.SetString(dr("MEISYO"))
                               Select c

                    If DATA.FirstOrDefault Is Nothing Then
                        Dim Item As New BikoMasterItem
                        Item.Meisyo = NGetSqlObject.SetString(dr("MEISYO"))
                        Item.Biko = NGetSqlObject.SetString(dr("BIKO"))
                        MYLIST_N.Add(Item)
                        MYLIST_N_UPDATE = True
                    End If
                Next
                ' Written back only when this section appended something, because the flag was
                ' reset just before the BIKO query.
                If MYLIST_N_UPDATE Then
                    If GlobalRegistry.NXmlClass.SaveXmlClass(Path.Combine(gr.GetBaseFolder, "Master\KokuBiko.xml"), MYLIST_N, GetType(List(Of BikoMasterItem)), False) = False Then
                        Log.WriteLine("口腔内情報備考マスタを保存できませんでした")
                        ErrFlg = True
                    End If
                End If
            End If

            '所見
            dt = Ndb.GetDataTable("SELECT * FROM SYUSO WHERE MUKO_FLG = 0 ORDER BY SORT_NO ")
            ' SYUSO and SYOJYO both merge into the one SyusoMaster list, each new item using its
            ' name as its Biko text too.
            MYLIST_N_UPDATE = False
            If dt IsNot Nothing Then
                For Each dr As DataRow In dt.Rows
                    Dim DATA = From c As BikoMasterItem In SyusoMaster
                               Where c.Meisyo = NGetSqlObject.SetString(dr("MEISYO"))
                               Select c

                    If DATA.FirstOrDefault Is Nothing Then
                        Dim Item As New BikoMasterItem
                        Item.Meisyo = NGetSqlObject.SetString(dr("MEISYO"))
                        Item.Biko = NGetSqlObject.SetString(dr("MEISYO"))
                        SyusoMaster.Add(Item)
                        MYLIST_N_UPDATE = True
                    End If

                Next
            End If
            ' Rows from SYOJYO are checked against the list that already holds the SYUSO
            ' additions, so a name present in both tables is added once.
            dt = Ndb.GetDataTable("SELECT * FROM SYOJYO WHERE MUKO_FLG = 0 ORDER BY SORT_NO ")
            If dt IsNot Nothing Then
                For Each dr As DataRow In dt.Rows
                    Dim DATA = From c As BikoMasterItem In SyusoMaster
                               Where c.Meisyo = NGetSqlObject.SetString(dr("MEISYO"))
                               Select c

                    If DATA.FirstOrDefault Is Nothing Then
                        Dim Item As New BikoMasterItem
                        Item.Meisyo = NGetSqlObject.SetString(dr("MEISYO"))
                        Item.Biko = NGetSqlObject.SetString(dr("MEISYO"))
                        SyusoMaster.Add(Item)
                        MYLIST_N_UPDATE = True
                    End If

                Next

                ' This save runs whenever the SYOJYO table was read, independent of the flag, and
                ' writes the entries merged from both SYUSO and SYOJYO.
                If GlobalRegistry.NXmlClass.SaveXmlClass(Path.Combine(gr.GetBaseFolder, "Master\KokuSyuso.xml"), SyusoMaster, GetType(List(Of BikoMasterItem)), False) = False Then
                    Log.WriteLine("口腔内情報備考マスタを保存できませんでした")
                    ErrFlg = True
                End If
            End If

            '病名
            dt = Ndb.GetDataTable("SELECT * FROM BYOMEI WHERE MUKO_FLG = 0 ORDER BY SORT_NO ")
            If dt IsNot Nothing Then
                For Each dr As DataRow In dt.Rows
                    ' An existing master item is found by its OldID, the same concatenated code
                    ' used as the KokuCod key.
                    Dim BYOMEI = (From c As KokuMasterItem In KokuMaster.Items
                                  Where c.OldID = NGetSqlObject.SetString(dr("HOSHIKI_KBN")) & NGetSqlObject.SetString(dr("BYOMEI_ID"))
                                  Select c).FirstOrDefault

                    ' Only unseen codes create master items; a known code keeps its stored fields
                    ' and ID unchanged.
                    If BYOMEI Is Nothing Then
                        Dim Item As New KokuMasterItem
                        Item.Meisyo = NGetSqlObject.SetString(dr("BYOMEI_NAME"))
                        Item.Ryakumei = NGetSqlObject.SetString(dr("BYOMEI_RYAKUMEI"))
                        ' Before and after texts are kept together in one Biko string separated by
                        ' CRLF.
                        Item.Biko = NGetSqlObject.SetString(dr("SHIGA_BEFORE_TEXT")) & vbCrLf & NGetSqlObject.SetString(dr("SHIGA_AFTER_TEXT"))
                        Item.OldID = NGetSqlObject.SetString(dr("HOSHIKI_KBN")) & NGetSqlObject.SetString(dr("BYOMEI_ID"))

                        Item.ByokiKbn = NGetSqlObject.SetInteger(dr("BYOMEI_KBN"))
                        ' Three fixed HOSHIKI_KBN 0 codes (BYOMEI_ID 1, 2 and 4) get fixed
                        ' colours; any other row uses COLOR when it is positive and falls back to
                        ' E_COLOR otherwise, both converted through GetColor into the HTML colour
                        ' string kept on the item.
                        If NGetSqlObject.SetInteger(dr("HOSHIKI_KBN")) = 0 And NGetSqlObject.SetInteger(dr("BYOMEI_ID")) = 1 Then
                            Item.Color = ColorTranslator.ToHtml(ColorTranslator.FromOle(7049665))
                        ElseIf NGetSqlObject.SetInteger(dr("HOSHIKI_KBN")) = 0 And NGetSqlObject.SetInteger(dr("BYOMEI_ID")) = 2 Then
                            Item.Color = ColorTranslator.ToHtml(ColorTranslator.FromOle(7049665))
                        ElseIf NGetSqlObject.SetInteger(dr("HOSHIKI_KBN")) = 0 And NGetSqlObject.SetInteger(dr("BYOMEI_ID")) = 4 Then
                            Item.Color = ColorTranslator.ToHtml(Color.FromArgb(60, 60, 60))
                        ElseIf NGetSqlObject.SetLong(dr("COLOR")) > 0 Then
                            Item.Color = GetColor(NGetSqlObject.SetLong(dr("COLOR")))
                        Else
                            Item.Color = GetColor(NGetSqlObject.SetLong(dr("E_COLOR")))
                        End If
                        ' MaxID is advanced before assignment, so with a stored MaxID of 40 the
                        ' next new item gets ID 41 and the master then records 41.
                        KokuMaster.MaxID += 1
                        Item.ID = KokuMaster.MaxID
                        ' EasyMode and ShikanFlg are only ever switched on here; a flag value
                        ' other than 1 leaves the item's default.
                        If NGetSqlObject.SetInteger(dr("EASY_FLG")) = 1 Then
                            Item.EasyMode = True
                        End If
                        Item.ShidaiFlg = False
                        If NGetSqlObject.SetInteger(dr("SHIKAN_FLG")) = 1 Then
                            Item.ShikanFlg = True
                        End If
                        ' CIRCLE_R is preferred and RGN_WIDTH is used when it is 0; widths from 1
                        ' to 20 are then doubled, so 8 becomes 16 while 25 stays 25.
                        Item.Width = NGetSqlObject.SetInteger(dr("CIRCLE_R"))
                        If Item.Width = 0 Then
                            Item.Width = NGetSqlObject.SetInteger(dr("RGN_WIDTH"))
                        End If
                        If Item.Width > 0 And Item.Width <= 20 Then
                            Item.Width = Item.Width * 2
                        End If
                        ' These flags are checked in order, so the last one set wins: with both
                        ' C_FLG and K_FLG equal to 1 the result is 3.
                        If NGetSqlObject.SetInteger(dr("C_FLG")) = 1 Then
                            Item.TokuteiKbn = 1
                        End If
                        If NGetSqlObject.SetInteger(dr("S_FLG")) = 1 Then
                            Item.TokuteiKbn = 2
                        End If
                        If NGetSqlObject.SetInteger(dr("K_FLG")) = 1 Then
                            Item.TokuteiKbn = 3
                        End If
                        ' For HOSHIKI_KBN 0 the mode comes from BYOMEI_ID (1→9, 2→10, 3→8, 4→9
                        ' plus TokuteiKbn 4, overriding the flags above), and other IDs leave Mode
                        ' untouched. HOSHIKI_KBN 6 maps to 7, and every other class uses its own
                        ' number, so class 2 gives mode 2.
                        If NGetSqlObject.SetInteger(dr("HOSHIKI_KBN")) = 0 Then
                            Select Case NGetSqlObject.SetInteger(dr("BYOMEI_ID"))
                                Case 1
                                    Item.Mode = 9
                                Case 2
                                    Item.Mode = 10
                                Case 3
                                    Item.Mode = 8
                                Case 4
                                    Item.Mode = 9
                                    Item.TokuteiKbn = 4
                            End Select
                        Else
                            If NGetSqlObject.SetInteger(dr("HOSHIKI_KBN")) = 6 Then
                                Item.Mode = 7
                            Else
                                Item.Mode = NGetSqlObject.SetInteger(dr("HOSHIKI_KBN"))
                            End If
                        End If
                        KokuMaster.Items.Add(Item)
                        ' Dictionary.Add throws if the same concatenated code occurs twice among
                        ' the BYOMEI rows in one run.
                        KokuCod.Add(NGetSqlObject.SetString(dr("HOSHIKI_KBN")) & NGetSqlObject.SetString(dr("BYOMEI_ID")), Item.ID)
                        MYLIST_N_UPDATE = True
                    Else
                        ' Known codes still enter KokuCod, pointing at the stored ID, so the SHIGA
                        ' pass can resolve codes created in earlier runs.
                        KokuCod.Add(NGetSqlObject.SetString(dr("HOSHIKI_KBN")) & NGetSqlObject.SetString(dr("BYOMEI_ID")), BYOMEI.ID)

                    End If
                Next

                ' The flag is not reset before the BYOMEI section, so additions to the findings
                ' list above also cause this file to be written.
                If MYLIST_N_UPDATE Then
                    If GlobalRegistry.NXmlClass.SaveXmlClass(Path.Combine(gr.GetBaseFolder, "Master\Koku.xml"), KokuMaster, GetType(KokuMaster), False) = False Then
                        Log.WriteLine("口腔内情報マスタを保存できませんでした")
                        ErrFlg = True
                    End If
                End If
            End If

            ' Records come in SHINRYOBI order; because files are named by date, a later record for
            ' the same patient and day overwrites the earlier file.
            dt = Ndb.GetDataTable("SELECT * FROM SHIGA WHERE MUKO_FLG = 0 ORDER BY SHINRYOBI ")

            If dt IsNot Nothing Then
                ' The extra step in Maximum keeps Value below the limit after every row; skipped
                ' rows do not advance the bar.
                PB.Maximum = dt.Rows.Count + 1
                PB.Value = 0

                For Each dr As DataRow In dt.Rows

                    Dim KOKU_DATA As New KokuItem
                    KOKU_DATA.Main = New List(Of KokuSubItem)


                    Dim KANA As String = GetKanjya(NGetSqlObject.SetInteger(dr("KANJYA_NO")))
                    Dim KANJYA_DATA As KanjyaItem

                    ' A record whose patient number resolves to no key is skipped entirely, with
                    ' no file and no patient update.
                    If KANA = "" Then Continue For
                    KANJYA_DATA = gr.GetKanjya(KANA, True)
                    ' An empty stored state string is replaced with a fixed 50-character default,
                    ' so the indexing below always has characters to read.
                    If String.IsNullOrEmpty(KANJYA_DATA.ShishikiSave) Then KANJYA_DATA.ShishikiSave = "00000000001111111700111111170011111117001111111700"

                    '失鋺処理で使っている
                    '1:健全 5：失鋺で健全
                    '2:C    7：失鋺でC
                    '3:I　　7：失鋺でI

                    Dim Retu As Integer
                    Dim Gyo As Integer
                    ' Positions are numbered Retu*10+Gyo, giving 11–18, 21–28, 31–38 and 41–48;
                    ' position N reads character N-1 of ShishikiSave, so 23 reads index 22, and a
                    ' stored 0 is treated as 1.
                    For Retu = 1 To 4
                        For Gyo = 1 To 8
                            Dim N As Integer = Retu * 10 + Gyo
                            KANJYA_DATA.Shishiki(N) = CInt(KANJYA_DATA.ShishikiSave.Substring(N - 1, 1))
                            If KANJYA_DATA.Shishiki(N) = 0 Then KANJYA_DATA.Shishiki(N) = 1
                        Next
                    Next

                    KOKU_DATA.Biko = NGetSqlObject.SetString(dr("BIKO"))
                    KOKU_DATA.Kikan = NGetSqlObject.SetString(dr("KIKAN"))
                    KOKU_DATA.Kno = KANA
                    KOKU_DATA.Shinryobi = NGetSqlObject.SetDate(dr("SHINRYOBI"))
                    KOKU_DATA.Syuso = NGetSqlObject.SetString(dr("SYUSO"))
                    ' The first argument 0 is passed to GetTanto together with the source doctor
                    ' code.
                    KOKU_DATA.TantoIshi = GetTanto(0, NGetSqlObject.SetInteger(dr("TANTO_ISHI_CODE")))
                    ' Each comma-separated piece gets a leading "6" before conversion, so "1,12"
                    ' yields 61 and 612; any piece CInt cannot convert is dropped silently by the
                    ' empty Catch.
                    Dim SONONTA() As String = Split(NGetSqlObject.SetString(dr("SONOTA")), ",")
                    If KOKU_DATA.Other Is Nothing Then KOKU_DATA.Other = New List(Of Integer)
                    For Each item As String In SONONTA
                        Try
                            KOKU_DATA.Other.Add(CInt("6" & item))
                        Catch ex As Exception

                        End Try
                    Next

                    Dim Z As Integer
                    ' Creates 50 empty sub-items at indices 0–49, so Main(N) is in range for every
                    ' position up to 48.
                    For Z = 0 To 49
                        Dim tmp As New KokuSubItem

                        KOKU_DATA.Main.Add(tmp)
                    Next
                    ' Each array has 51 slots (0–50) and only 1–50 are filled, so a position
                    ' number indexes them directly without subtracting one.
                    Dim SISHIKI_K() As String = New String(50) {}
                    Dim SISHIKI_C() As String = New String(50) {}
                    Dim SISHIKI_Cb() As String = New String(50) {}
                    Dim SISHIKI_Cd() As String = New String(50) {}
                    Dim SISHIKI_Cl() As String = New String(50) {}
                    Dim SISHIKI_Cm() As String = New String(50) {}
                    Dim SISHIKI_Co() As String = New String(50) {}
                    Dim SISHIKI_Ib() As String = New String(50) {}
                    Dim SISHIKI_Id() As String = New String(50) {}
                    Dim SISHIKI_Il() As String = New String(50) {}
                    Dim SISHIKI_Im() As String = New String(50) {}
                    Dim SISHIKI_Io() As String = New String(50) {}
                    Dim SISHIKI_T() As String = New String(50) {}
                    Dim SISHIKI_S() As String = New String(50) {}
                    Dim SISHIKI_M() As String = New String(50) {}
                    Dim SISHIKI_N() As String = New String(50) {}
                    Dim SISHIKI_PUL() As String = New String(50) {}
                    Dim SISHIKI_PER() As String = New String(50) {}
                    Dim SISHIKI_END() As String = New String(50) {}

                    ' The order of the source columns here must match the order in which SISHIKI
                    ' indices are split into the named arrays below.
                    Dim SISHIKI(18) As String
                    SISHIKI(0) = NGetSqlObject.SetString(dr("SHISHIKI_K"))
                    SISHIKI(1) = NGetSqlObject.SetString(dr("SHISHIKI_C"))
                    SISHIKI(2) = NGetSqlObject.SetString(dr("SHISHIKI_Cb"))
                    SISHIKI(3) = NGetSqlObject.SetString(dr("SHISHIKI_Cd"))
                    SISHIKI(4) = NGetSqlObject.SetString(dr("SHISHIKI_Cl"))
                    SISHIKI(5) = NGetSqlObject.SetString(dr("SHISHIKI_Cm"))
                    SISHIKI(6) = NGetSqlObject.SetString(dr("SHISHIKI_Co"))
                    SISHIKI(7) = NGetSqlObject.SetString(dr("SHISHIKI_Ib"))
                    SISHIKI(8) = NGetSqlObject.SetString(dr("SHISHIKI_Id"))
                    SISHIKI(9) = NGetSqlObject.SetString(dr("SHISHIKI_Il"))
                    SISHIKI(10) = NGetSqlObject.SetString(dr("SHISHIKI_Im"))
                    SISHIKI(11) = NGetSqlObject.SetString(dr("SHISHIKI_Io"))
                    SISHIKI(12) = NGetSqlObject.SetString(dr("SHISHIKI_T"))
                    SISHIKI(13) = NGetSqlObject.SetString(dr("SHISHIKI_S"))
                    SISHIKI(14) = NGetSqlObject.SetString(dr("SHISHIKI_M"))
                    SISHIKI(15) = NGetSqlObject.SetString(dr("SHISHIKI_N"))
                    SISHIKI(16) = NGetSqlObject.SetString(dr("SHISHIKI_PUL"))
                    SISHIKI(17) = NGetSqlObject.SetString(dr("SHISHIKI_PER"))
                    SISHIKI(18) = NGetSqlObject.SetString(dr("SHISHIKI_END"))
                    Dim sms As Integer
                    ' A field shorter than 50 characters is not padded but replaced entirely, so
                    ' all of its positions read as 0.
                    For sms = 0 To 18
                        If SISHIKI(sms).Length < 50 Then SISHIKI(sms) = "00000000000000000000000000000000000000000000000000"
                    Next

                    ' Character Z-1 of each 50-character field becomes slot Z, giving one
                    ' single-character code per position.
                    For Z = 1 To 50
                        SISHIKI_K(Z) = SISHIKI(0).Substring(Z - 1, 1)
                        SISHIKI_C(Z) = SISHIKI(1).Substring(Z - 1, 1)
                        SISHIKI_Cb(Z) = SISHIKI(2).Substring(Z - 1, 1)
                        SISHIKI_Cd(Z) = SISHIKI(3).Substring(Z - 1, 1)
                        SISHIKI_Cl(Z) = SISHIKI(4).Substring(Z - 1, 1)
                        SISHIKI_Cm(Z) = SISHIKI(5).Substring(Z - 1, 1)
                        SISHIKI_Co(Z) = SISHIKI(6).Substring(Z - 1, 1)
                        SISHIKI_Ib(Z) = SISHIKI(7).Substring(Z - 1, 1)
                        SISHIKI_Id(Z) = SISHIKI(8).Substring(Z - 1, 1)
                        SISHIKI_Il(Z) = SISHIKI(9).Substring(Z - 1, 1)
                        SISHIKI_Im(Z) = SISHIKI(10).Substring(Z - 1, 1)
                        SISHIKI_Io(Z) = SISHIKI(11).Substring(Z - 1, 1)
                        SISHIKI_T(Z) = SISHIKI(12).Substring(Z - 1, 1)
                        SISHIKI_S(Z) = SISHIKI(13).Substring(Z - 1, 1)
                        SISHIKI_M(Z) = SISHIKI(14).Substring(Z - 1, 1)
                        SISHIKI_N(Z) = SISHIKI(15).Substring(Z - 1, 1)
                        SISHIKI_PUL(Z) = SISHIKI(16).Substring(Z - 1, 1)
                        SISHIKI_PER(Z) = SISHIKI(17).Substring(Z - 1, 1)
                        SISHIKI_END(Z) = SISHIKI(18).Substring(Z - 1, 1)
                    Next

                    For Retu = 1 To 4
                        For Gyo = 1 To 8
                            Dim N As Integer = Retu * 10 + Gyo
                            ' Mode starts at 1 and the later Select blocks overwrite it in order,
                            ' so an Io code beats an Im code, which beats a K code.
                            KOKU_DATA.Main(N).Mode = 1

                            ' Each single-character code is compared with integers through
                            ' implicit conversion, so "2" matches Case 2 and "0" leaves the
                            ' defaults.
                            Select Case SISHIKI_K(N)
                                Case 0
                                Case 1
                                    KOKU_DATA.Main(N).Mode = 9
                                    KANJYA_DATA.Shishiki(N) = 5
                                    '失鋺で健全
                                Case 2
                                    KOKU_DATA.Main(N).Mode = 5
                                    KANJYA_DATA.Shishiki(N) = 7
                                    '失鋺でC
                                Case 3
                                    KOKU_DATA.Main(N).Mode = 10
                                    KANJYA_DATA.Shishiki(N) = 7
                                    '失鋺でI
                            End Select

                            ' In Case 2 the state is set to 2 and then to 1, so 1 is the final
                            ' value; Imp takes the ID of the master item whose OldID is "22", i.e.
                            ' HOSHIKI_KBN 2 with BYOMEI_ID 2.
                            Select Case SISHIKI_Im(N)
                                Case 1
                                    KOKU_DATA.Main(N).Mode = 2
                                    KANJYA_DATA.Shishiki(N) = 2
                                Case 2
                                    KOKU_DATA.Main(N).Mode = 2
                                    KANJYA_DATA.Shishiki(N) = 2
                                    Dim IMPLANT As KokuMasterItem = (From c In KokuMaster.Items
                                     Where c.OldID = "22"
                                     Select c).FirstOrDefault
                                    If IMPLANT IsNot Nothing Then KOKU_DATA.Main(N).Imp = IMPLANT.ID
                                    KANJYA_DATA.Shishiki(N) = 1
                            End Select

                            ' In Case 2 the final state is 6, and Imp takes the ID of the item
                            ' with OldID "50", overwriting any value set by the Im block.
                            Select Case SISHIKI_Io(N)
                                Case 1
                                    KOKU_DATA.Main(N).Mode = 3
                                    KANJYA_DATA.Shishiki(N) = 4
                                Case 2
                                    KOKU_DATA.Main(N).Mode = 3
                                    KANJYA_DATA.Shishiki(N) = 4
                                    Dim PON_BR As KokuMasterItem = (From c In KokuMaster.Items
                                      Where c.OldID = "50"
                                      Select c).FirstOrDefault
                                    If PON_BR IsNot Nothing Then KOKU_DATA.Main(N).Imp = PON_BR.ID
                                    KANJYA_DATA.Shishiki(N) = 6
                            End Select


                            ' The Io digit with prefix 5 selects P, for example "3" gives key
                            ' "53"; codes missing from KokuCod leave P unset, and the Il block
                            ' further down can overwrite it.
                            If SISHIKI_Io(N) > 0 Then
                                If KokuCod.ContainsKey("5" & SISHIKI_Io(N)) Then KOKU_DATA.Main(N).P = KokuCod("5" & SISHIKI_Io(N))
                            End If

                            ' Any non-zero T code links IP to the single master item with OldID
                            ' "30", whatever the digit is.
                            If SISHIKI_T(N) > 0 Then
                                Dim Bridge_S As KokuMasterItem = (From c In KokuMaster.Items
                                      Where c.OldID = "30"
                                      Select c).FirstOrDefault
                                If Bridge_S IsNot Nothing Then KOKU_DATA.Main(N).IP = Bridge_S.ID
                            End If

                            ' The C digit uses class prefix 1, so digit 2 looks up "12".
                            If SISHIKI_C(N) > 0 Then
                                If KokuCod.ContainsKey("1" & SISHIKI_C(N)) Then KOKU_DATA.Main(N).C = KokuCod("1" & SISHIKI_C(N))
                            End If


                            ' The five surface codes share class prefix 2 and fill C1 to C5
                            ' independently.
                            If SISHIKI_Cb(N) > 0 Then
                                If KokuCod.ContainsKey("2" & SISHIKI_Cb(N)) Then KOKU_DATA.Main(N).C1 = KokuCod("2" & SISHIKI_Cb(N))
                            End If
                            If SISHIKI_Cd(N) > 0 Then
                                If KokuCod.ContainsKey("2" & SISHIKI_Cd(N)) Then KOKU_DATA.Main(N).C2 = KokuCod("2" & SISHIKI_Cd(N))
                            End If
                            If SISHIKI_Cl(N) > 0 Then
                                If KokuCod.ContainsKey("2" & SISHIKI_Cl(N)) Then KOKU_DATA.Main(N).C3 = KokuCod("2" & SISHIKI_Cl(N))
                            End If
                            If SISHIKI_Cm(N) > 0 Then
                                If KokuCod.ContainsKey("2" & SISHIKI_Cm(N)) Then KOKU_DATA.Main(N).C4 = KokuCod("2" & SISHIKI_Cm(N))
                            End If
                            If SISHIKI_Co(N) > 0 Then
                                If KokuCod.ContainsKey("2" & SISHIKI_Co(N)) Then KOKU_DATA.Main(N).C5 = KokuCod("2" & SISHIKI_Co(N))
                            End If

                            ' These fill I1 to I5 with class prefix 3, reusing the Im and Io
                            ' digits already used for Mode above.
                            If SISHIKI_Ib(N) > 0 Then
                                If KokuCod.ContainsKey("3" & SISHIKI_Ib(N)) Then KOKU_DATA.Main(N).I1 = KokuCod("3" & SISHIKI_Ib(N))
                            End If
                            If SISHIKI_Id(N) > 0 Then
                                If KokuCod.ContainsKey("3" & SISHIKI_Id(N)) Then KOKU_DATA.Main(N).I2 = KokuCod("3" & SISHIKI_Id(N))
                            End If
                            If SISHIKI_Il(N) > 0 Then
                                If KokuCod.ContainsKey("3" & SISHIKI_Il(N)) Then KOKU_DATA.Main(N).I3 = KokuCod("3" & SISHIKI_Il(N))
                            End If
                            If SISHIKI_Im(N) > 0 Then
                                If KokuCod.ContainsKey("3" & SISHIKI_Im(N)) Then KOKU_DATA.Main(N).I4 = KokuCod("3" & SISHIKI_Im(N))
                            End If
                            If SISHIKI_Io(N) > 0 Then
                                If KokuCod.ContainsKey("3" & SISHIKI_Io(N)) Then KOKU_DATA.Main(N).I5 = KokuCod("3" & SISHIKI_Io(N))
                            End If

                            ' PUL and N both write Pul, and N runs second, so N's item wins when
                            ' both codes are non-zero.
                            If SISHIKI_PUL(N) > 0 Then
                                Dim SHOKUNATSU As KokuMasterItem = (From c In KokuMaster.Items
                                      Where c.OldID = "61"
                                      Select c).FirstOrDefault
                                If SHOKUNATSU IsNot Nothing Then KOKU_DATA.Main(N).Pul = SHOKUNATSU.ID
                            End If
                            If SISHIKI_N(N) > 0 Then
                                Dim NIZE As KokuMasterItem = (From c In KokuMaster.Items
                                      Where c.OldID = "67"
                                      Select c).FirstOrDefault
                                If NIZE IsNot Nothing Then KOKU_DATA.Main(N).Pul = NIZE.ID
                            End If
                            If SISHIKI_PER(N) > 0 Then
                                Dim HUKUKUN As KokuMasterItem = (From c In KokuMaster.Items
                                      Where c.OldID = "62"
                                      Select c).FirstOrDefault
                                If HUKUKUN IsNot Nothing Then KOKU_DATA.Main(N).Per = HUKUKUN.ID
                            End If

                            ' Runs after the Io lookup, so a non-zero Il code replaces the P value
                            ' set from Io.
                            If SISHIKI_Il(N) > 0 Then
                                If KokuCod.ContainsKey("5" & SISHIKI_Il(N)) Then KOKU_DATA.Main(N).P = KokuCod("5" & SISHIKI_Il(N))
                            End If

                        Next
                    Next


                    ' The string is rebuilt from Shishiki(1..50); every value set above is a
                    ' single digit, so the saved string stays 50 characters long.
                    KANJYA_DATA.ShishikiSave = ""
                    For Z = 1 To 50
                        KANJYA_DATA.ShishikiSave &= KANJYA_DATA.Shishiki(Z)
                    Next
                    ' A failed patient update is logged with name, chart number and date, and
                    ' conversion carries on with the clinical file.
                    If gr.SetKanjya(KANJYA_DATA) = False Then
                        Dim sb As New StringBuilder
                        sb.Append("（口腔情報）")
                        sb.Append(KANJYA_DATA.KanjyaMei)
                        sb.Append("(")
                        sb.Append(KANJYA_DATA.KaruteNo)
                        sb.Append(")の")
                        sb.Append(KOKU_DATA.Shinryobi.ToString("yyyy/MM/dd"))
                        sb.Append("データを保存できませんでした")

                        Log.WriteLine(sb.ToString)
                        ErrFlg = True
                    End If
                    ' One file per patient and exam date under Clinical, named KOKU plus yyyyMMdd,
                    ' for example KOKU20240105.xml.
                    Dim KOKU_FILE As String = Path.Combine(gr.GetPatientFolder(KANA), "Clinical\KOKU" & KOKU_DATA.Shinryobi.ToString("yyyyMMdd") & ".xml")
                    If GlobalRegistry.NXmlClass.SaveXmlClass(KOKU_FILE, KOKU_DATA, GetType(KokuItem), False) = False Then
                        Dim sb As New StringBuilder
                        sb.Append("（口腔内情報）")
                        sb.Append(KANJYA_DATA.KanjyaMei)
                        sb.Append("(")
                        sb.Append(KANJYA_DATA.KaruteNo)
                        sb.Append(")の")
                        sb.Append(KOKU_DATA.Shinryobi.ToString("yyyy/MM/dd"))
                        sb.Append("データを保存できませんでした")

                        Log.WriteLine(sb.ToString)
                        ErrFlg = True
                    Else
                        Dim fi As New FileInfo(KOKU_FILE)
                        ' The file's modified time is set to the exam date, and only after a
                        ' successful save.
                        fi.LastWriteTime = KOKU_DATA.Shinryobi
                    End If

                    PB.Value += 1

                Next
                ' CloseConnection is reached only when SHIGA was read, while the Using block ends
                ' Ndb's scope on every path.
                Ndb.CloseConnection()
            End If
        End Using
        ' Reached even when some saves failed; ErrFlg carries that outcome.
        Return True
    End Function
#End Region

End Class
