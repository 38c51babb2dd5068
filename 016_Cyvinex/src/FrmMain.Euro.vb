' Migrates data from the Jet database Sweden.mdb in NDFolder into the application's XML files, in
' five passes over one open connection: implant name masters, memo word masters, per-patient
' memos, diagnosis records and per-patient implant records. Master lists and patient files are
' first loaded from their existing XML and new rows are merged in, so saved entries are kept and
' names or dates already present are skipped. The memo and implant passes walk KLst, using each
' entry's OldCode to query the old tables and its KaruteNo to find the patient folder, while
' diagnosis rows reach a patient through GetKanjya instead. A failed save writes a line to Log and
' sets ErrFlg, and the run carries on; both return paths shown give True. LblStatus text and PB
' values are updated between and within passes.
Imports System.IO
Imports System.Text

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    Private Function Euro() As Boolean
        ' When the database file is absent nothing is converted and the method still returns True,
        ' so the result alone does not tell a skipped run from a completed one.
        If Not NFil.FileExt(IO.Path.Combine(NDFolder, "Sweden.mdb")) Then Return True

        Using nw As New NOleDb("provider=microsoft.jet.oledb.4.0;data source=" & Path.Combine(NDFolder, "Sweden.mdb"))
            ' Only rows with MUKO_FLG = 0 are read; the memo master, memo data and implant data
            ' queries use the same filter, but the SHINDAN query does not.
            Dim Tbl As DataTable = nw.GetDataTable("SELECT * FROM MEISYO_MASTER WHERE MUKO_FLG = 0")
            LblStatus.Text = "インプラントマスタ情報をコンバート中です"

            ' Each list starts from what is already saved, so the merge below appends rather than
            ' replaces; a file that loads as Nothing is replaced by an empty list just below.
            Dim BikoList1 As List(Of BikoMasterItem) = DirectCast(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\ImpHotetsu.xml"), GetType(List(Of BikoMasterItem))), List(Of BikoMasterItem))
            Dim BikoList2 As List(Of BikoMasterItem) = DirectCast(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\ImpProduct.xml"), GetType(List(Of BikoMasterItem))), List(Of BikoMasterItem))
            Dim BikoList3 As List(Of BikoMasterItem) = DirectCast(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\ImpDiameter.xml"), GetType(List(Of BikoMasterItem))), List(Of BikoMasterItem))
            Dim BikoList4 As List(Of BikoMasterItem) = DirectCast(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\ImpLength.xml"), GetType(List(Of BikoMasterItem))), List(Of BikoMasterItem))
            Dim BikoList5 As List(Of BikoMasterItem) = DirectCast(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\ImpAbutment.xml"), GetType(List(Of BikoMasterItem))), List(Of BikoMasterItem))
            If BikoList1 Is Nothing Then BikoList1 = New List(Of BikoMasterItem)
            If BikoList2 Is Nothing Then BikoList2 = New List(Of BikoMasterItem)
            If BikoList3 Is Nothing Then BikoList3 = New List(Of BikoMasterItem)
            If BikoList4 Is Nothing Then BikoList4 = New List(Of BikoMasterItem)
            If BikoList5 Is Nothing Then BikoList5 = New List(Of BikoMasterItem)
            If Tbl IsNot Nothing Then
                For Each R As DataRow In Tbl.Rows
                    Dim Target As List(Of BikoMasterItem) = Nothing
                    ' KBN picks the target list: 1 ImpProduct, 2 ImpHotetsu, 3 ImpAbutment, 4
                    ' ImpDiameter, 5 ImpLength. The numbered variable names do not follow KBN
                    ' order, so check the file name each list is saved to before changing a case.
                    Select Case NGetSqlObject.SetInteger(R("KBN"))
                        Case 1
                            Target = BikoList2
                        Case 2
                            Target = BikoList1
                        Case 3
                            Target = BikoList5
                        Case 4
                            Target = BikoList3
                        Case 5
                            Target = BikoList4
                    End Select
                    ' A name is added only when no item in the chosen list already has the same
                    ' Meisyo. New items go into that same list, so duplicates within the table are
                    ' dropped too: with a saved list holding A and rows A, B, B, the list ends as
                    ' A, B.
                    Dim S1 = (From C In Target
                                Where C.Meisyo = NGetSqlObject.SetString(R("MEISYO"))).FirstOrDefault
                    If S1 Is Nothing Then
                        Dim Ins As New BikoMasterItem
                        Ins.Meisyo = NGetSqlObject.SetString(R("MEISYO"))
                        ' This switch repeats the mapping above; the two must change together, or
                        ' a name could be checked against one list and added to another.
                        Select Case NGetSqlObject.SetInteger(R("KBN"))
                            Case 1
                                BikoList2.Add(Ins)
                            Case 2
                                BikoList1.Add(Ins)
                            Case 3
                                BikoList5.Add(Ins)
                            Case 4
                                BikoList3.Add(Ins)
                            Case 5
                                BikoList4.Add(Ins)
                        End Select
                    End If
                Next
            End If

            ' Lists that are still empty are not written, so no empty master file is created; a
            ' failed save is logged and flagged while the remaining lists are still saved.
            If BikoList2.Count > 0 Then
                If Not GlobalRegistry.NXmlClass.SaveXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\ImpProduct.xml"), BikoList2, GetType(List(Of BikoMasterItem)), False) Then
                    Log.WriteLine("（インプラント管理）製品マスタをコンバートできません")
                    ErrFlg = True
                End If
            End If
            If BikoList1.Count > 0 Then
                If Not GlobalRegistry.NXmlClass.SaveXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\ImpHotetsu.xml"), BikoList1, GetType(List(Of BikoMasterItem)), False) Then
                    Log.WriteLine("（インプラント管理）補綴様式マスタをコンバートできません")
                    ErrFlg = True
                End If
            End If
            If BikoList3.Count > 0 Then
                If Not GlobalRegistry.NXmlClass.SaveXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\ImpDiameter.xml"), BikoList3, GetType(List(Of BikoMasterItem)), False) Then
                    Log.WriteLine("（インプラント管理）直径マスタをコンバートできません")
                    ErrFlg = True
                End If
            End If
            If BikoList5.Count > 0 Then
                If Not GlobalRegistry.NXmlClass.SaveXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\ImpAbutment.xml"), BikoList5, GetType(List(Of BikoMasterItem)), False) Then
                    Log.WriteLine("（インプラント管理）アバットメントマスタをコンバートできません")
                    ErrFlg = True
                End If
            End If
            If BikoList4.Count > 0 Then
                If Not GlobalRegistry.NXmlClass.SaveXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\ImpLength.xml"), BikoList4, GetType(List(Of BikoMasterItem)), False) Then
                    Log.WriteLine("（インプラント管理）長さマスタをコンバートできません")
                    ErrFlg = True
                End If
            End If

            ' The memo word master follows the same load, merge-by-name and save pattern, using
            ' MEMO_WORD as the name and KBN 1 to 4 for KarteBiko1 to KarteBiko4.
            Tbl = nw.GetDataTable("SELECT * FROM MEMO_MASTER WHERE MUKO_FLG = 0")
            LblStatus.Text = "インプラントマスタ情報をコンバート中です"

            Dim KM1 As List(Of BikoMasterItem) = DirectCast(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\KarteBiko1.xml"), GetType(List(Of BikoMasterItem))), List(Of BikoMasterItem))
            Dim KM2 As List(Of BikoMasterItem) = DirectCast(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\KarteBiko2.xml"), GetType(List(Of BikoMasterItem))), List(Of BikoMasterItem))
            Dim KM3 As List(Of BikoMasterItem) = DirectCast(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\KarteBiko3.xml"), GetType(List(Of BikoMasterItem))), List(Of BikoMasterItem))
            Dim KM4 As List(Of BikoMasterItem) = DirectCast(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\KarteBiko4.xml"), GetType(List(Of BikoMasterItem))), List(Of BikoMasterItem))
            If KM1 Is Nothing Then KM1 = New List(Of BikoMasterItem)
            If KM2 Is Nothing Then KM2 = New List(Of BikoMasterItem)
            If KM3 Is Nothing Then KM3 = New List(Of BikoMasterItem)
            If KM4 Is Nothing Then KM4 = New List(Of BikoMasterItem)

            If Tbl IsNot Nothing Then
                For Each R As DataRow In Tbl.Rows
                    Dim Target As List(Of BikoMasterItem) = Nothing
                    Select Case NGetSqlObject.SetInteger(R("KBN"))
                        Case 1
                            Target = KM1
                        Case 2
                            Target = KM2
                        Case 3
                            Target = KM3
                        Case 4
                            Target = KM4
                    End Select
                    Dim S1 = (From C In Target
                                Where C.Meisyo = NGetSqlObject.SetString(R("MEMO_WORD"))).FirstOrDefault
                    If S1 Is Nothing Then
                        Dim Ins As New BikoMasterItem
                        Ins.Meisyo = NGetSqlObject.SetString(R("MEMO_WORD"))
                        Select Case NGetSqlObject.SetInteger(R("KBN"))
                            Case 1
                                KM1.Add(Ins)
                            Case 2
                                KM2.Add(Ins)
                            Case 3
                                KM3.Add(Ins)
                            Case 4
                                KM4.Add(Ins)
                        End Select
                    End If
                Next
            End If

            If KM1.Count > 0 Then
                If Not GlobalRegistry.NXmlClass.SaveXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\KarteBiko1.xml"), KM1, GetType(List(Of BikoMasterItem)), False) Then
                    Log.WriteLine("（患者メモ）メモマスタをコンバートできません")
                    ErrFlg = True
                End If
            End If
            If KM2.Count > 0 Then
                If Not GlobalRegistry.NXmlClass.SaveXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\KarteBiko2.xml"), KM2, GetType(List(Of BikoMasterItem)), False) Then
                    Log.WriteLine("（患者メモ）メモマスタをコンバートできません")
                    ErrFlg = True
                End If
            End If
            If KM3.Count > 0 Then
                If Not GlobalRegistry.NXmlClass.SaveXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\KarteBiko3.xml"), KM3, GetType(List(Of BikoMasterItem)), False) Then
                    Log.WriteLine("（患者メモ）メモマスタをコンバートできません")
                    ErrFlg = True
                End If
            End If
            If KM4.Count > 0 Then
                If Not GlobalRegistry.NXmlClass.SaveXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\KarteBiko4.xml"), KM4, GetType(List(Of BikoMasterItem)), False) Then
                    Log.WriteLine("（患者メモ）メモマスタをコンバートできません")
                    ErrFlg = True
                End If
            End If

            LblStatus.Text = "患者メモ情報をコンバート中です"
            Me.Refresh()

            ' Maximum is one more than the number of patients and Value rises once per patient, so
            ' Value stays within range for the whole loop.
            PB.Maximum = KLst.Count + 1
            PB.Value = 0

            For Each S In KLst
                ' Rows come ordered by SHINRYOBI then ID, which decides which memo is kept when a
                ' date repeats and what SortNo each kept memo gets.
                Tbl = nw.GetDataTable("SELECT * FROM MEMO_DATA WHERE MUKO_FLG = 0 AND KANJYA_NO = " & CStr(S.OldCode) & " ORDER BY SHINRYOBI , ID")
                If Tbl IsNot Nothing Then
                    ' The patient's existing Karte.xml is merged into; KNo is set from the list
                    ' entry so the save path below is the same folder the file was loaded from.
                    Dim Kar As KarteItem = DirectCast(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetPatientFolder(S.KaruteNo), "Clinical\Karte.xml"), GetType(KarteItem)), KarteItem)
                    If Kar Is Nothing Then Kar = New KarteItem
                    If Kar.Items Is Nothing Then Kar.Items = New List(Of KarteSubItem)
                    Kar.KNo = S.KaruteNo

                    Dim ix As Integer = 1
                    For Each R As DataRow In Tbl.Rows
                        ' Only the first memo per date is kept, checking dates already in the file
                        ' as well as ones added earlier in this loop.
                        Dim Sb = (From C In Kar.Items
                                    Where C.Shinryobi = NGetSqlObject.SetDate(R("SHINRYOBI"))).FirstOrDefault
                        If Sb Is Nothing Then
                            Dim Ins As New KarteSubItem
                            Ins.Comment = NGetSqlObject.SetString(R("MEMO_WORD"))
                            Ins.Shishikisave = NGetSqlObject.SetString(R("SHISHIKI"))
                            Ins.Shinryobi = NGetSqlObject.SetDate(R("SHINRYOBI"))
                            Ins.SortNo = ix
                            Kar.Items.Add(Ins)
                        End If
                        ' ix counts every row, kept or skipped, so SortNo is the row's position in
                        ' query order: rows dated d1, d1, d2 give items d1 with SortNo 1 and d2
                        ' with SortNo 3.
                        ix += 1
                    Next

                    ' The file is saved whenever the query returned a table, even an empty one, so
                    ' a patient with no memo rows still gets a Karte.xml holding KNo and any
                    ' earlier items. On failure the patient is looked up again in KLst by KaruteNo
                    ' to name them in the log; if none matches, only ErrFlg is set.
                    If Not GlobalRegistry.NXmlClass.SaveXmlClass(NFil.GetFullPath(gr.GetPatientFolder(Kar.KNo), "Clinical\Karte.xml"), Kar, GetType(KarteItem), False) Then
                        Dim Sb1 = (From C In KLst
                                    Where C.KaruteNo = Kar.KNo).FirstOrDefault
                        If Sb1 IsNot Nothing Then
                            Dim SB As New StringBuilder
                            SB.Append("（患者メモ管理）")
                            SB.Append(Sb1.KanjyaMei)
                            SB.Append("(")
                            SB.Append("データを保存できませんでした")
                            Log.WriteLine(SB.ToString)
                        End If
                        ErrFlg = True
                    End If
                End If
                PB.Value += 1
            Next

            ' Every SHINDAN row is read, and each is tied to a patient through GetKanjya on
            ' KANJYA_ID rather than through KLst.
            Tbl = nw.GetDataTable("SELECT * FROM SHINDAN ")
            If Tbl IsNot Nothing Then
                Dim eu As EuroItem

                LblStatus.Text = "診断情報をコンバート中です"
                Me.Refresh()

                PB.Maximum = Tbl.Rows.Count + 1
                PB.Value = 0

                ' One EuroItem is reused for every row; KNo, Kensabi, ShindanSave and Biko are
                ' reassigned on each pass before the save, and Biko gets a fresh list so memos do
                ' not carry over between rows.
                eu = New EuroItem

                For Each R As DataRow In Tbl.Rows
                    eu.KNo = GetKanjya(CInt(R("KANJYA_ID")))
                    ' Rows whose KANJYA_ID gives an empty KNo are skipped before PB is advanced,
                    ' so Value can finish below Maximum by more than one.
                    If eu.KNo = "" Then Continue For
                    eu.Kensabi = NGetSqlObject.SetDate(R("SHINRYOBI"))

                    ' The arrays have 51 slots and only 1 to 50 are used, so index i matches
                    ' character i of each source string; slot 0 stays 0.
                    Dim Ag(50) As Integer
                    Dim Am(50) As Integer
                    Dim Mg(50) As Integer
                    Dim Mm(50) As Integer

                    Dim wg As String = NGetSqlObject.SetString(R("G"))
                    Dim wam As String = NGetSqlObject.SetString(R("PL"))
                    Dim wag As String = NGetSqlObject.SetString(R("PG"))
                    Dim wmm As String = NGetSqlObject.SetString(R("PC"))

                    ' G, PL, PG and PC must each hold at least 50 characters, each a digit;
                    ' otherwise Substring or CInt throws and the exception leaves this method.
                    For i As Integer = 1 To 50
                        Ag(i) = CInt(wg.Substring(i - 1, 1))
                        Am(i) = CInt(wam.Substring(i - 1, 1))
                        Mg(i) = CInt(wag.Substring(i - 1, 1))
                        Mm(i) = CInt(wmm.Substring(i - 1, 1))
                    Next

                    Dim ws As String = ""
                    ' Each position becomes one code digit, tested in this order: G set gives 1;
                    ' PL and PC both set give 3; PL alone 2; PG and PC both set 5; PG alone 4;
                    ' anything else, including PC alone, 0. Only the value 1 counts as set, and
                    ' earlier tests win, so a position with G 0 and PL, PG and PC all 1 gives 3.
                    ' The result always has 50 characters.
                    For i As Integer = 1 To 50
                        If Ag(i) = 1 Then
                            ws = ws & "1"
                        ElseIf Am(i) = 1 And Mm(i) = 1 Then
                            ws = ws & "3"
                        ElseIf Am(i) = 1 Then
                            ws = ws & "2"
                        ElseIf Mg(i) = 1 And Mm(i) = 1 Then
                            ws = ws & "5"
                        ElseIf Mg(i) = 1 Then
                            ws = ws & "4"
                        Else
                            ws = ws & "0"
                        End If
                    Next
                    eu.ShindanSave = ws

                    eu.Biko = New List(Of EuroSubItem)

                    ' Every memo of the patient is attached to each of that patient's diagnosis
                    ' rows, leaving out MEMO_DATA that is exactly one space; each keeps its SNO as
                    ' sNo.
                    Dim Tbl2 As DataTable = nw.GetDataTable("SELECT * FROM KANJYA_MEMO WHERE KANJYA_ID = " & CStr(CInt(R("KANJYA_ID"))) & " AND MEMO_DATA <> ' '")
                    If Tbl2 IsNot Nothing Then
                        For Each R2 As DataRow In Tbl2.Rows
                            Dim ein As New EuroSubItem
                            ein.sNo = NGetSqlObject.SetInteger(R2("SNO"))
                            ein.Biko = NGetSqlObject.SetString(R2("MEMO_DATA"))
                            eu.Biko.Add(ein)
                        Next
                    End If

                    ' The file name is EURO plus the exam date as yyyyMMdd, so two rows for one
                    ' patient on the same date are saved to the same path, the later row last.
                    If Not GlobalRegistry.NXmlClass.SaveXmlClass(NFil.GetFullPath(gr.GetPatientFolder(eu.KNo), "Clinical\" & "EURO" & eu.Kensabi.ToString("yyyyMMdd") & ".xml"), eu, GetType(EuroItem), False) Then
                        Dim SC = (From C In KLst
                                    Where C.KaruteNo = eu.KNo).FirstOrDefault
                        If SC IsNot Nothing Then
                            Dim SB As New StringBuilder
                            SB.Append("（ユーロペリオ　患者メモ）")
                            SB.Append(SC.KanjyaMei)
                            SB.Append("(")
                            SB.Append(SC.KaruteNo)
                            SB.Append(")の")
                            SB.Append(eu.Kensabi.ToString("yyyy/MM/dd"))
                            SB.Append("データを保存できませんでした")
                            Log.WriteLine(SB.ToString)
                        End If
                        ErrFlg = True
                    Else
                        ' After a successful save the file's last write time is set to the exam
                        ' date; any error doing so is ignored and does not set ErrFlg.
                        Try
                            Dim ifu As New FileInfo(NFil.GetFullPath(gr.GetPatientFolder(eu.KNo), "Clinical\" & "EURO" & eu.Kensabi.ToString("yyyyMMdd") & ".xml"))
                            ifu.LastWriteTime = eu.Kensabi
                        Catch ex As Exception

                        End Try
                    End If
                    PB.Value += 1
                Next
            End If

            LblStatus.Text = "インプラント情報をコンバート中です"
            Me.Refresh()

            PB.Maximum = KLst.Count + 1
            PB.Value = 0

            ' Implant records follow the memo pattern: load Implant.xml, add a row only when no
            ' item has the same SHINRYOBI, then save whenever a table came back, even an empty
            ' one.
            For Each S In KLst
                Tbl = nw.GetDataTable("SELECT * FROM IMPLANT_DATA WHERE MUKO_FLG = 0 AND KANJYA_NO = " & CStr(S.OldCode) & " ORDER BY SHINRYOBI")
                If Tbl IsNot Nothing Then
                    Dim Imp As ImpItem = DirectCast(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetPatientFolder(S.KaruteNo), "Clinical\Implant.xml"), GetType(ImpItem)), ImpItem)
                    If Imp Is Nothing Then Imp = New ImpItem
                    If Imp.Items Is Nothing Then Imp.Items = New List(Of ImpSubItem)
                    Imp.KNo = S.KaruteNo

                    Dim ix As Integer = 1
                    For Each R As DataRow In Tbl.Rows
                        Dim Sb = (From C In Imp.Items
                                    Where C.Shinryobi = NGetSqlObject.SetDate(R("SHINRYOBI"))).FirstOrDefault
                        If Sb Is Nothing Then
                            Dim Ins As New ImpSubItem
                            ' IMPLANT_MEISYO feeds Product, WIDTH and HEIGHT feed Diameter and
                            ' Length, and SNO goes into ShishikiSave.
                            Ins.Product = NGetSqlObject.SetString(R("IMPLANT_MEISYO"))
                            Ins.Hotetsu = NGetSqlObject.SetString(R("HOTETSU"))
                            Ins.Diameter = NGetSqlObject.SetString(R("WIDTH"))
                            Ins.Length = NGetSqlObject.SetString(R("HEIGHT"))
                            Ins.Biko = NGetSqlObject.SetString(R("BIKO"))
                            Ins.Abutment = NGetSqlObject.SetString(R("ABUTMENT"))
                            Ins.Shinryobi = NGetSqlObject.SetDate(R("SHINRYOBI"))
                            Ins.SerialNo = NGetSqlObject.SetString(R("SERIAL_NO"))
                            Ins.ShishikiSave = NGetSqlObject.SetString(R("SNO"))
                            ' JYOKYO_FLG 0 marks the record as Implant; any other value marks it
                            ' Complete.
                            If NGetSqlObject.SetInteger(R("JYOKYO_FLG")) = 0 Then
                                Ins.Type = EnumImplant.Implant
                            Else
                                Ins.Type = EnumImplant.Complete
                            End If
                            Imp.Items.Add(Ins)
                        End If
                    Next

                    If Not GlobalRegistry.NXmlClass.SaveXmlClass(NFil.GetFullPath(gr.GetPatientFolder(Imp.KNo), "Clinical\Implant.xml"), Imp, GetType(ImpItem), False) Then
                        Dim Sb1 = (From C In KLst
                                    Where C.KaruteNo = Imp.KNo).FirstOrDefault
                        If Sb1 IsNot Nothing Then
                            Dim SB As New StringBuilder
                            SB.Append("（インプラント管理）")
                            SB.Append(Sb1.KanjyaMei)
                            SB.Append("データを保存できませんでした")
                            Log.WriteLine(SB.ToString)
                        End If
                        ErrFlg = True
                    End If
                End If
                PB.Value += 1
            Next

            ' The connection is closed explicitly before the Using block disposes nw.
            nw.CloseConnection()
        End Using
        Return True
    End Function

End Class
