' Converts risk-management data from the RC.mdb Jet database into the XML files used elsewhere in
' the program, and updates the status label text and PB's Maximum and Value as it goes. It runs in
' one pass over a single connection. First it builds the item master (RCMaster.xml), then merges
' the two remark tables into RCBiko.xml, then writes per-patient Diagnodent files, then stores the
' active item count in BS.xml, and last writes per-patient RC files. The KOMOKU pass fills the Dic
' and TempRC lookups, so it must run before the RC table pass, which turns item IDs into names and
' levels. Save failures are logged and set ErrFlg, and conversion continues.
Option Explicit On

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    'リスク管理関連ワーク
    Private Function RC() As Boolean
        Dim RCM As New RCMaster
        Dim RCBiko As List(Of BikoMasterItem)
        RCM.Items = New List(Of RCMasterItem)

        Dim TempRC As New List(Of RCMasterItem)
        ' Existing remarks are loaded first so that later merging only appends remarks not already
        ' present; a missing or unreadable file starts an empty list.
        RCBiko = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\RCBiko.xml"), GetType(List(Of BikoMasterItem)))
        If RCBiko Is Nothing Then
            RCBiko = New List(Of BikoMasterItem)
        End If

        ' The Using block disposes the connection even if a query throws part way through the
        ' conversion.
        Using PDB As New NOleDb(String.Concat("provider=microsoft.jet.oledb.4.0;data source=", IO.Path.Combine(NDFolder, "RC.mdb")))
            ' Maps each KOMOKU_ID to the item name chosen for it, so the RC table's K1..K16 ID
            ' columns can later be turned into names.
            Dim Dic As New Dictionary(Of Integer, String)

            LblStatus.Text = "リスク管理マスタ情報をコンバート中です"

            Dim dt As DataTable = PDB.GetDataTable("SELECT * FROM KOMOKU ORDER BY MODE , ICHI")
            If Not dt Is Nothing Then

                For Each dr As DataRow In dt.Rows

                    ' Items are matched by name against RCM.Items, which only holds active items,
                    ' so a later KOMOKU row with the same name as an earlier active one reuses
                    ' that item instead of creating a second.
                    Dim OItem As RCMasterItem = (From i As RCMasterItem In RCM.Items Where i.Meisyo = NGetSqlObject.SetString(dr("MEISYO"))).FirstOrDefault
                    If OItem Is Nothing Then
                        Dim Item As New RCMasterItem With {
                            .Level = NGetSqlObject.SetInteger(dr("HYOKA"))
                        }
                        If NGetSqlObject.SetInteger(dr("VALUE_FLG")) = 1 Then
                            Item.UseValue = True
                        Else
                            Item.UseValue = False
                        End If
                        ' The flags are tested in a fixed order and the first one equal to 1 wins;
                        ' if none is set, Relation keeps its default value.
                        If NGetSqlObject.SetInteger(dr("NENREI_FLG")) = 1 Then
                            Item.Relation = RCMasterItem.RelationEnum.Nenrei
                        ElseIf NGetSqlObject.SetInteger(dr("DIAG_FLG")) = 1 Then
                            Item.Relation = RCMasterItem.RelationEnum.CPI
                        ElseIf NGetSqlObject.SetInteger(dr("PLAQUE_FLG")) = 1 Then
                            Item.Relation = RCMasterItem.RelationEnum.PCR
                        ElseIf NGetSqlObject.SetInteger(dr("POCKET_FLG")) = 1 Then
                            Item.Relation = RCMasterItem.RelationEnum.PI4
                        ElseIf NGetSqlObject.SetInteger(dr("BLOOD_FLG")) = 1 Then
                            Item.Relation = RCMasterItem.RelationEnum.BOP
                        End If
                        Item.Meisyo = NGetSqlObject.SetString(dr("MEISYO"))
                        Item.SubItems = New List(Of RCMasterSubItem)

                        ' Fetches the grade rows for this item, keyed by mode, item ID and its
                        ' grade number, and keeps them in HYOKA_ID order so list index matches
                        ' grade order.
                        Dim DT2 As DataTable = PDB.GetDataTable("SELECT * FROM HYOKA WHERE MODE = " &
                                    NGetSqlObject.SetInteger(dr("MODE")) & " AND KOMOKU_ID = " &
                                    NGetSqlObject.SetInteger(dr("KOMOKU_ID")) & " AND HYOKA_NO = " &
                                    NGetSqlObject.SetInteger(dr("HYOKA")) & " ORDER BY HYOKA_ID")
                        If Not DT2 Is Nothing Then
                            For Each R2 As DataRow In DT2.Rows
                                Dim SItem As New RCMasterSubItem With {
                                    .Max = NGetSqlObject.SetDouble(R2("VALUE_MAX")),
                                    .Min = NGetSqlObject.SetDouble(R2("VALUE_MIN")),
                                    .Meisyo = NGetSqlObject.SetString(R2("MEISYO")),
                                    .Biko = NGetSqlObject.SetString(R2("COMMENT"))
                                }
                                Item.SubItems.Add(SItem)
                            Next
                        End If
                        ' Pads the grade list to at least 11 entries (indexes 0 to 10), so a grade
                        ' number up to 10 can index SubItems later without range checks.
                        Do While Item.SubItems.Count <= 10
                            Item.SubItems.Add(New RCMasterSubItem)
                        Loop

                        ' Only rows not invalidated (MUKO_FLG 0) and in use (USE_FLG 1) go into
                        ' the saved master, but every row goes into TempRC and Dic so that
                        ' historical RC records pointing at inactive items still resolve.
                        If NGetSqlObject.SetInteger(dr("MUKO_FLG")) = 0 And NGetSqlObject.SetInteger(dr("USE_FLG")) = 1 Then
                            RCM.Items.Add(Item)
                        End If
                        TempRC.Add(Item)
                        ' Dictionary.Add throws if the same KOMOKU_ID appears twice in KOMOKU.
                        Dic.Add(NGetSqlObject.SetInteger(dr("KOMOKU_ID")), Item.Meisyo)
                    Else
                        TempRC.Add(OItem)
                        Dic.Add(NGetSqlObject.SetInteger(dr("KOMOKU_ID")), OItem.Meisyo)
                    End If
                Next

                ' Fills the master up to at least 16 items with unset placeholders at level 3,
                ' each with 11 empty grades; e.g. 12 active items gain 4 placeholders.
                Do While RCM.Items.Count <= 15
                    Dim Item As New RCMasterItem With {
                                .Meisyo = "（未設定）",
                                .Level = 3,
                                .SubItems = New List(Of RCMasterSubItem)
                    }
                    Item.SubItems.Add(New RCMasterSubItem)
                    Item.SubItems.Add(New RCMasterSubItem)
                    Item.SubItems.Add(New RCMasterSubItem)
                    Item.SubItems.Add(New RCMasterSubItem)
                    Item.SubItems.Add(New RCMasterSubItem)
                    Item.SubItems.Add(New RCMasterSubItem)
                    Item.SubItems.Add(New RCMasterSubItem)
                    Item.SubItems.Add(New RCMasterSubItem)
                    Item.SubItems.Add(New RCMasterSubItem)
                    Item.SubItems.Add(New RCMasterSubItem)
                    Item.SubItems.Add(New RCMasterSubItem)
                    RCM.Items.Add(Item)
                Loop

                ' A failed save is logged and flagged but does not stop the remaining conversions.
                If GlobalRegistry.NXmlClass.SaveXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\RCMaster.xml"), RCM, GetType(RCMaster), False) = False Then
                    Log.WriteLine("（リスク管理）マスタをコンバートできません")
                    ErrFlg = True
                End If
            End If

            Dim BikoCng As Boolean = False
            ' Customer remarks (C_BIKO) are merged before P_BIKO, so when both tables hold the
            ' same remark text, the C_BIKO row's name and flag are the ones kept.
            dt = PDB.GetDataTable("SELECT * FROM C_BIKO WHERE MUKO_FLG = 0 ORDER BY SORT_NO")
            If Not dt Is Nothing Then
                For Each dr As DataRow In dt.Rows
                    Dim OItem As IEnumerable(Of BikoMasterItem) = From i As BikoMasterItem In RCBiko Where i.Biko = NGetSqlObject.SetString(dr("BIKO"))
                    ' Matching is on the remark text only; an existing entry is never updated,
                    ' only new texts are appended.
                    If OItem.FirstOrDefault Is Nothing Then
                        Dim Item As New BikoMasterItem With {
                            .Biko = NGetSqlObject.SetString(dr("BIKO")),
                            .Meisyo = NGetSqlObject.SetString(dr("MEISYO"))
                        }
                        If NGetSqlObject.SetInteger(dr("D_FLG")) = 1 Then
                            Item.DFlg = True
                        End If
                        RCBiko.Add(Item)
                        BikoCng = True
                    End If
                Next
            End If
            dt = PDB.GetDataTable("SELECT * FROM P_BIKO WHERE MUKO_FLG = 0 ORDER BY SORT_NO")
            If Not dt Is Nothing Then
                For Each dr As DataRow In dt.Rows
                    Dim OItem As IEnumerable(Of BikoMasterItem) = From i As BikoMasterItem In RCBiko Where i.Biko = NGetSqlObject.SetString(dr("BIKO"))
                    If OItem.FirstOrDefault Is Nothing Then
                        Dim Item As New BikoMasterItem With {
                            .Biko = NGetSqlObject.SetString(dr("BIKO")),
                            .Meisyo = NGetSqlObject.SetString(dr("MEISYO"))
                        }
                        If NGetSqlObject.SetInteger(dr("D_FLG")) = 1 Then
                            Item.DFlg = True
                        End If
                        RCBiko.Add(Item)
                        BikoCng = True
                    End If
                Next
            End If

            ' The remark file is rewritten only when at least one remark was added, so a rerun
            ' with no new remarks leaves it untouched.
            If BikoCng Then
                If GlobalRegistry.NXmlClass.SaveXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\RCBiko.xml"), RCBiko, GetType(List(Of BikoMasterItem)), False) = False Then
                    Log.WriteLine("（リスク管理）備考マスタをコンバートできません")
                    ErrFlg = True
                End If
            End If

            'Diagnodent
            LblStatus.Text = "Diagnodentデータをコンバート中です"
            dt = PDB.GetDataTable("SELECT * FROM DIAGNODENT WHERE MUKO_FLG = 0 ")
            If Not dt Is Nothing Then
                ' The Maximum is one above the row count, so stepping once per converted row never
                ' reaches past it.
                PB.Maximum = dt.Rows.Count + 1
                PB.Value = 0
                For Each dr As DataRow In dt.Rows
                    ' Rows whose patient number yields an empty string are skipped entirely,
                    ' without a log entry or a progress step.
                    Dim KNo As String = GetKanjya(NGetSqlObject.SetInteger(dr("KANJYA_NO")))
                    If KNo = "" Then
                    Else
                        Dim Item As New DiagItem With {
                            .Data = New List(Of DiagSubItem),
                            .KensashiSave = "00000000001111111000111111100011111110001111111000"
                        }
                        ' Seeds Kensashi(1..50) one digit per position from the 50-character
                        ' default pattern.
                        For i = 1 To 50
                            Item.Kensashi(i) = CInt(Item.KensashiSave.Substring(i - 1, 1))
                        Next
                        Item.KNo = KNo
                        Item.Kensabi = NGetSqlObject.SetDate(dr("SHINRYOBI"))

                        ' D_VALUE must hold at least 1350 comma-separated numbers (90 positions by
                        ' 5 readings by 3 values); index 0 of each dimension is left unused. For
                        ' example i=2, j=1, k=3 reads Vs(17).
                        Dim Val(90, 5, 3) As Integer
                        Dim Vs() As String = Split(NGetSqlObject.SetString(dr("D_VALUE")), ",")
                        For i = 1 To 90
                            For j = 1 To 5
                                For k = 1 To 3
                                    '(12-1)*X*Y + (34-1)*Y + 5-1
                                    Val(i, j, k) = Vs((i - 1) * 15 + (j - 1) * 3 + (k - 1))
                                Next
                            Next
                        Next
                        For i = 1 To 90
                            For j = 1 To 5
                                ' A reading is kept only when its third value is positive; the
                                ' first two values are coordinates.
                                If Val(i, j, 3) > 0 Then
                                    Dim sItem As New DiagSubItem
                                    ' Positions 51 to 90 fold onto 11 to 50 and mark that slot
                                    ' with 2, so i=61 is stored as sNo 21. Positions 1 to 50 mark
                                    ' their own slot with 1.
                                    If i > 50 Then
                                        Item.Kensashi(i - 40) = 2
                                        sItem.sNo = i - 40
                                    Else
                                        Item.Kensashi(i) = 1
                                        sItem.sNo = i
                                    End If
                                    sItem.Value = Val(i, j, 3)
                                    ' Coordinates are divided by 30 and rounded by CInt, which
                                    ' rounds halves to even: 45 gives 1.5 and becomes 2, while 75
                                    ' gives 2.5 and also becomes 2.
                                    sItem.X = CInt(Val(i, j, 1) / 30)
                                    sItem.Y = CInt(Val(i, j, 2) / 30)
                                    Item.Data.Add(sItem)
                                End If
                            Next
                        Next
                        ' Keeps the highest reading per stored slot; slots run 1 to 50 because
                        ' positions above 50 were folded down, and index 0 stays zero.
                        Dim Max(50) As Integer
                        For Each Diag As DiagSubItem In Item.Data
                            If Max(Diag.sNo) < Diag.Value Then
                                Max(Diag.sNo) = Diag.Value
                            End If
                        Next
                        Dim Total As Integer = 0
                        ' Each slot scores at most once, from its highest reading, testing the
                        ' highest threshold first; with thresholds of 10, 20 and 30, a maximum of
                        ' 25 adds Diag2Point, and a maximum of 10 or less adds nothing.
                        For i = 0 To 50
                            If Max(i) > 0 Then
                                If Max(i) > BS.Diag3Value Then
                                    Total += BS.Diag3Point
                                ElseIf Max(i) > BS.Diag2Value Then
                                    Total += BS.Diag2Point
                                ElseIf Max(i) > BS.Diag1Value Then
                                    Total += BS.Diag1Point
                                End If
                            End If
                        Next
                        Item.Point = Total

                        ' Rebuilds the 50-character string from Kensashi so the saved file
                        ' reflects the slots marked 1 or 2 by the readings above.
                        Item.KensashiSave = ""
                        For i = 1 To 50
                            If Item.Kensashi(i) = 0 Then
                                Item.KensashiSave &= "0"
                            Else
                                Item.KensashiSave &= CStr(Item.Kensashi(i))
                            End If
                        Next

                        ' The file name holds the patient and exam date only, so two rows for the
                        ' same patient on the same day write the same file and the later row
                        ' overwrites it.
                        Dim FName As String = IO.Path.Combine(gr.GetPatientFolder(KNo), String.Concat("Clinical\DIAG", Item.Kensabi.ToString("yyyyMMdd"), ".xml"))
                        If GlobalRegistry.NXmlClass.SaveXmlClass(FName, Item, GetType(DiagItem), False) = False Then
                            Log.WriteLine("（Diagnodent）" & Item.KNo & "(" & Item.Kensabi & ")をコンバートできません")
                            ErrFlg = True
                        Else
                            Dim fi As New IO.FileInfo(FName)
                            ' The file's timestamp is set to the exam date rather than the
                            ' conversion time.
                            fi.LastWriteTime = Item.Kensabi
                        End If
                        PB.Value += 1
                        ' Lets the form repaint and process pending messages during the long loop.
                        Application.DoEvents()
                    End If
                Next

            End If

            ' The count uses the same active-item condition as the master filter; when it is zero,
            ' the stored count is left as it was.
            Dim i1 As Integer = PDB.GetDataInteger("SELECT COUNT(*) FROM KOMOKU WHERE MUKO_FLG = 0 AND USE_FLG = 1 ")
            If i1 > 0 Then
                BS.RCCount = i1
                If GlobalRegistry.NXmlClass.SaveXmlClass(IO.Path.Combine(gr.GetBaseFolder(), "BS.xml"), BS, GetType(BaseSettingInfo), True) = False Then
                    Log.WriteLine("（リスク管理）項目数をセットできません")
                    ErrFlg = True
                End If
            End If

            LblStatus.Text = "リスク管理データをコンバート中です"
            dt = PDB.GetDataTable("SELECT * FROM RC WHERE MUKO_FLG = 0 ")
            If Not dt Is Nothing Then
                PB.Maximum = dt.Rows.Count + 1
                PB.Value = 0
                For Each dr As DataRow In dt.Rows
                    Dim Item As New RCItem
                    Item.KNo = GetKanjya(NGetSqlObject.SetInteger(dr("KANJYA_NO")))
                    If Item.KNo = "" Then
                    Else
                        ' The C_BIKO remark is used unless it is empty or a single space, in which
                        ' case P_BIKO is taken.
                        If NGetSqlObject.SetString(dr("C_BIKO")) <> "" And NGetSqlObject.SetString(dr("C_BIKO")) <> " " Then
                            Item.Biko = NGetSqlObject.SetString(dr("C_BIKO"))
                        Else
                            Item.Biko = NGetSqlObject.SetString(dr("P_BIKO"))
                        End If
                        Item.Kensabi = NGetSqlObject.SetDate(dr("SHINRYOBI"))
                        ' The same PERSON value is looked up under two categories, 1 and 2, to
                        ' fill both assignee fields.
                        Item.TantoIshi = GetTanto(1, NGetSqlObject.SetInteger(dr("PERSON")))
                        Item.TantoEiseishi = GetTanto(2, NGetSqlObject.SetInteger(dr("PERSON")))

                        Item.Items = New List(Of RCSubItem)
                        ' Columns K1..K16 hold item IDs with their values in V and grades in H; a
                        ' zero ID or one not found in Dic is dropped.
                        For i = 1 To 16
                            If NGetSqlObject.SetInteger(dr("K" & i)) > 0 Then
                                If Dic.ContainsKey(NGetSqlObject.SetInteger(dr("K" & i))) Then
                                    Dim Temp As New RCSubItem With {
                                        .Meisyo = Dic(NGetSqlObject.SetInteger(dr("K" & i))),
                                        .Value = NGetSqlObject.SetInteger(dr("V" & i)),
                                        .Hyoka = NGetSqlObject.SetInteger(dr("H" & i))
                                    }
                                    ' TempRC is searched rather than the saved master so that
                                    ' inactive items still supply their level and grade names.
                                    Dim RCMItem As RCMasterItem = (From j As RCMasterItem In TempRC Where j.Meisyo = Temp.Meisyo).FirstOrDefault
                                    If Not RCMItem Is Nothing Then
                                        ' The grade is scaled by the item's level, e.g. grade 2 at
                                        ' level 3 gives about 0.667.
                                        Temp.HyokaChart = Temp.Hyoka / RCMItem.Level
                                        ' The grade is used directly as a list index, so grade 0
                                        ' names the first grade row; an out-of-range grade leaves
                                        ' HyokaMeisyo unset.
                                        If RCMItem.SubItems.Count > Temp.Hyoka Then
                                            Temp.HyokaMeisyo = RCMItem.SubItems(Temp.Hyoka).Meisyo
                                        End If
                                    End If
                                    Item.Items.Add(Temp)
                                End If
                            End If
                        Next

                        ' Like the Diagnodent files, one file per patient and exam date, so
                        ' same-day rows overwrite each other.
                        Dim FName As String = NFil.GetFullPath(gr.GetPatientFolder(Item.KNo), String.Concat("Clinical\RC", Item.Kensabi.ToString("yyyyMMdd"), ".xml"))
                        If GlobalRegistry.NXmlClass.SaveXmlClass(FName, Item, GetType(RCItem), False) = False Then
                            Log.WriteLine("（リスク管理）" & Item.KNo & "(" & Item.Kensabi & ")をコンバートできません")
                            ErrFlg = True
                        Else
                            Dim fi As New IO.FileInfo(FName)
                            fi.LastWriteTime = Item.Kensabi
                        End If
                        PB.Value += 1
                        Application.DoEvents()
                    End If
                Next
            End If

            PDB.CloseConnection()
        End Using

        ' Returns True whenever the method runs to the end; save failures show only through ErrFlg
        ' and the log.
        Return True
    End Function

End Class
