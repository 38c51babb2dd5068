' Converts records from two Jet databases into the program's XML files. Pocket reads PP.mdb. On a
' full run (KanjyaCode 0) it first merges three master tables into their XML masters. It then
' turns each POCKET row into a PocketItem with per-tooth arrays and summary counts, and saves it
' to the patient's Clinical folder. TantoImport reads the PERSON table of IIN.mdb, fills the Ishi
' and Eiseishi maps, adds missing staff to BS.Tantosya and saves BS.xml. Both functions drive the
' shared LblStatus and PB controls, and report failures through Log and ErrFlg rather than through
' their return value.
Imports System.IO
Imports System.Text
Imports Leadtools
Imports Leadtools.Codecs
Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

#Region " Windows フォーム デザイナで生成されたコード "

#End Region

#Region " ポケット "

    Private Function Pocket() As Boolean
        ' A Nothing result from LoadXmlClass becomes an empty list, so the merge below always has
        ' a list to search and add to.
        Dim BikoLst As List(Of BikoMasterItem) = GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(gr.GetBaseFolder, "Master\PocketBiko.xml"), GetType(List(Of BikoMasterItem)))
        If BikoLst Is Nothing Then
            BikoLst = New List(Of BikoMasterItem)
        End If

        Dim SokuteiInfo As PocketSokuteijyunInfo = GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(gr.GetBaseFolder, "Master\PocketSokuteijyun.xml"), GetType(PocketSokuteijyunInfo))
        If SokuteiInfo Is Nothing Then
            SokuteiInfo = New PocketSokuteijyunInfo
        End If
        ' The loaded object can carry a Nothing Item list, which the merge loop would otherwise
        ' dereference.
        If SokuteiInfo.Item Is Nothing Then
            SokuteiInfo.Item = New List(Of PocketSokuteijyunItem)
        End If

        Dim TitleLst As List(Of BikoMasterItem) = GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(gr.GetBaseFolder, "Master\PocketTitle.xml"), GetType(List(Of BikoMasterItem)))
        If TitleLst Is Nothing Then
            TitleLst = New List(Of BikoMasterItem)
        End If

        Using oleConn As New NOleDb("provider=microsoft.jet.oledb.4.0;data source=" & Path.Combine(NDFolder, "PP.mdb"))
            'ポケット備考マスタ
            Dim dt As DataTable
            ' Masters are merged only when KanjyaCode is 0; a run for one patient goes straight to
            ' that patient's POCKET rows.
            If KanjyaCode = 0 Then
                dt = oleConn.GetDataTable("SELECT * FROM POCKET_BIKO WHERE MUKO_FLG = 0 ORDER BY SORT_NO ")
                Dim AChg As Boolean = False
                If Not dt Is Nothing Then
                    For Each dr As DataRow In dt.Rows
                        ' Rows are matched to existing entries by Meisyo only. An entry already in
                        ' the XML keeps its own Biko and DFlg, and only unseen names are appended.
                        If BikoLst.Where(Function(n) n.Meisyo = NGetSqlObject.SetString(dr("MEISYO"))).FirstOrDefault Is Nothing Then
                            Dim bm As New BikoMasterItem
                            bm.Meisyo = NGetSqlObject.SetString(dr("MEISYO"))
                            bm.Biko = NGetSqlObject.SetString(dr("BIKO"))
                            ' D_FLG of 1 gives True; any other value, including 0, gives False.
                            If NGetSqlObject.SetInteger(dr("D_FLG")) = 1 Then
                                bm.DFlg = True
                            Else
                                bm.DFlg = False
                            End If
                            BikoLst.Add(bm)
                            AChg = True
                        End If
                    Next
                    ' The XML is rewritten only when at least one entry was added, so an unchanged
                    ' master file is left alone.
                    If AChg = True Then
                        If GlobalRegistry.NXmlClass.SaveXmlClass(Path.Combine(gr.GetBaseFolder, "Master\PocketBiko.xml"), BikoLst, GetType(List(Of BikoMasterItem)), False) = False Then
                            Log.WriteLine("ポケット備考マスタを保存できませんでした")
                            ErrFlg = True
                        End If
                    End If
                End If

                'ポケット印刷タイトルマスタ
                dt = oleConn.GetDataTable("SELECT * FROM POCKET_TITLE WHERE MUKO_FLG = 0 ORDER BY SORT_NO ")
                ' The flag is reset here so that a change in the remarks master does not by itself
                ' force the title master to be saved.
                AChg = False
                If Not dt Is Nothing Then
                    For Each dr As DataRow In dt.Rows
                        If TitleLst.Where(Function(n) n.Meisyo = NGetSqlObject.SetString(dr("MEISYO"))).FirstOrDefault Is Nothing Then
                            Dim bm As New BikoMasterItem
                            bm.Meisyo = NGetSqlObject.SetString(dr("MEISYO"))
                            TitleLst.Add(bm)
                            AChg = True
                        End If
                    Next
                    If AChg = True Then
                        If GlobalRegistry.NXmlClass.SaveXmlClass(Path.Combine(gr.GetBaseFolder, "Master\PocketTitle.xml"), TitleLst, GetType(List(Of BikoMasterItem)), False) = False Then
                            Log.WriteLine("ポケット印刷タイトルマスタを保存できませんでした")
                            ErrFlg = True
                        End If
                    End If
                End If


                ' Measurement-order entries are keyed by the NAME column and copy the MODE1, MODE4
                ' and MODE6 strings as read.
                dt = oleConn.GetDataTable("SELECT * FROM SOKUTEIHO WHERE MUKO_FLG = 0 ORDER BY SORT_NO ")
                If Not dt Is Nothing Then
                    For Each dr As DataRow In dt.Rows
                        If SokuteiInfo.Item.Where(Function(n) n.Meisyo = NGetSqlObject.SetString(dr("NAME"))).FirstOrDefault Is Nothing Then
                            Dim si As New PocketSokuteijyunItem
                            si.Meisyo = NGetSqlObject.SetString(dr("NAME"))
                            si.Mode1 = NGetSqlObject.SetString(dr("MODE1"))
                            si.Mode4 = NGetSqlObject.SetString(dr("MODE4"))
                            si.Mode6 = NGetSqlObject.SetString(dr("MODE6"))
                            SokuteiInfo.Item.Add(si)
                            AChg = True
                        End If
                    Next
                    If AChg = True Then
                        If GlobalRegistry.NXmlClass.SaveXmlClass(Path.Combine(gr.GetBaseFolder, "Master\PocketSokuteijyun.xml"), SokuteiInfo, GetType(PocketSokuteijyunInfo), False) = False Then
                            Log.WriteLine("ポケット測定順マスタを保存できませんでした")
                            ErrFlg = True
                        End If
                    End If
                End If
            End If

            LblStatus.Text = "ポケットデータをコンバート中です"
            If KanjyaCode = 0 Then
                dt = oleConn.GetDataTable("SELECT * FROM POCKET WHERE MUKO_FLG = 0 ")
            Else
                ' A non-zero KanjyaCode restricts conversion to that patient's active rows.
                dt = oleConn.GetDataTable("SELECT * FROM POCKET WHERE MUKO_FLG = 0 AND KANJYA_NO = " & KanjyaCode)
            End If

            If Not dt Is Nothing Then
                ' The bar is sized one above the row count, and it advances only for rows that
                ' reach the end of the loop body.
                PB.Maximum = dt.Rows.Count + 1
                PB.Value = 0

                For Each dr As DataRow In dt.Rows

                    Dim KNo As String = GetKanjya(NGetSqlObject.SetInteger(dr("KANJYA_NO")))
                    ' Rows whose patient number GetKanjya returns as empty are skipped without a
                    ' file and without advancing the progress bar.
                    If KNo = "" Then
                        Continue For
                    End If

                    'データ書き込み
                    Dim pi As New PocketItem
                    pi.KNo = KNo

                    ' Slot 0 is left empty and slots 1 to 6 are used, matching the 1-based site
                    ' index used by the other per-site arrays; these slots start as runs of "0"
                    ' that are 50 and 100 characters long.
                    pi.GBISave(0) = ""
                    pi.GBISave(1) = "00000000000000000000000000000000000000000000000000"
                    pi.GBISave(2) = "00000000000000000000000000000000000000000000000000"
                    pi.GBISave(3) = "00000000000000000000000000000000000000000000000000"
                    pi.GBISave(4) = "00000000000000000000000000000000000000000000000000"
                    pi.GBISave(5) = "00000000000000000000000000000000000000000000000000"
                    pi.GBISave(6) = "00000000000000000000000000000000000000000000000000"

                    pi.AlSave(0) = ""
                    pi.AlSave(1) = "0000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000"
                    pi.AlSave(2) = "0000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000"
                    pi.AlSave(3) = "0000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000"
                    pi.AlSave(4) = "0000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000"
                    pi.AlSave(5) = "0000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000"
                    pi.AlSave(6) = "0000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000"

                    ' A PMODE other than 1, 4 or 6 leaves PMode as a new PocketItem holds it, and
                    ' such a tooth then adds nothing to AllCount below.
                    Select Case NGetSqlObject.SetInteger(dr("PMODE"))
                        Case 1
                            pi.PMode = PocketModeEnum.Mode1
                        Case 4
                            pi.PMode = PocketModeEnum.Mode4
                        Case 6
                            pi.PMode = PocketModeEnum.Mode6
                    End Select
                    ' BMODE 0 selects PocketBloodHa; every other value selects PocketBloodBui,
                    ' which changes how PI10 is counted below.
                    If NGetSqlObject.SetInteger(dr("BMODE")) = 0 Then
                        pi.BMode = PocketBloodModeEnum.PocketBloodHa
                    Else
                        pi.BMode = PocketBloodModeEnum.PocketBloodBui
                    End If
                    pi.Kensabi = NGetSqlObject.SetDate(dr("SHINRYOBI"))

                    Dim KensaShi As String = ""
                    Dim KChuShi As String = NGetSqlObject.SetString(dr("KENSASHI"))
                    Dim KenShi As String = NGetSqlObject.SetString(dr("SHISHIKI"))
                    ' Each of the 50 positions takes 3 where KENSASHI has "1", else 2 where
                    ' SHISHIKI has "1", else 1; KENSASHI wins when both are set. A position beyond
                    ' the end of a shorter value counts as not "1". Example: KENSASHI "10…" and
                    ' SHISHIKI "11…" start the result with "32".
                    For mIdx As Integer = 0 To 49
                        If Mid(KChuShi, mIdx + 1, 1) = "1" Then
                            KensaShi = KensaShi & "3"
                        ElseIf Mid(KenShi, mIdx + 1, 1) = "1" Then
                            KensaShi = KensaShi & "2"
                        Else
                            KensaShi = KensaShi & "1"
                        End If
                    Next
                    pi.KensashiSave = KensaShi

                    ' The POCKET, SYUKETSU, HAINO and FURCATION columns are numbered 1 to 6 and
                    ' land in the same slot numbers.
                    pi.PocketSave(0) = ""
                    For mLp As Integer = 1 To 6
                        pi.PocketSave(mLp) = NGetSqlObject.SetString(dr("POCKET" & mLp))
                    Next
                    pi.SyuketsuSave(0) = ""
                    For mLp As Integer = 1 To 6
                        pi.SyuketsuSave(mLp) = NGetSqlObject.SetString(dr("SYUKETSU" & mLp))
                    Next
                    pi.HainoSave(0) = ""
                    For mLp As Integer = 1 To 6
                        pi.HainoSave(mLp) = NGetSqlObject.SetString(dr("HAINO" & mLp))
                    Next
                    pi.FurcationSave(0) = ""
                    For mLp As Integer = 1 To 6
                        pi.FurcationSave(mLp) = NGetSqlObject.SetString(dr("FURCATION" & mLp))
                    Next
                    pi.TaisyukuSave = NGetSqlObject.SetString(dr("SHINIKU_TAISYUKU"))
                    pi.FuchakuSave = NGetSqlObject.SetString(dr("FUCHAKU_SHINIKU"))
                    pi.DoyoSave = NGetSqlObject.SetString(dr("DOYO"))
                    pi.Biko = NGetSqlObject.SetString(dr("BIKO"))

                    pi.TantoEiseishi = GetTanto(0, NGetSqlObject.SetInteger(dr("PERSON")))

                    ' Each tooth 1 to 50 takes one character from Kensashi, Doyo, Syuketsu, Haino
                    ' and Furcation, and two from Taisyuku and Pocket. The two-character sources
                    ' must hold 100 characters and the others 50, or Substring throws. Example:
                    ' tooth 3 takes Pocket characters at indexes 4 and 5.
                    For TLp As Integer = 1 To 50
                        pi.Kensashi(TLp) = pi.KensashiSave.Substring(TLp - 1, 1)
                        pi.Doyo(TLp) = pi.DoyoSave.Substring(TLp - 1, 1)
                        pi.Taisyuku(TLp) = pi.TaisyukuSave.Substring(TLp * 2 - 2, 2)

                        For TLp2 As Integer = 1 To 6
                            pi.Pocket(TLp2, TLp) = pi.PocketSave(TLp2).Substring(TLp * 2 - 2, 2)
                            pi.Syuketsu(TLp2, TLp) = pi.SyuketsuSave(TLp2).Substring(TLp - 1, 1)
                            pi.Haino(TLp2, TLp) = pi.HainoSave(TLp2).Substring(TLp - 1, 1)
                            pi.Furcation(TLp2, TLp) = pi.FurcationSave(TLp2).Substring(TLp - 1, 1)
                        Next
                    Next

                    'BOPの算出（未使用なので適当）
                    '歯数、総測定数、PI4、PI7、PI10
                    Dim ToothCount As Integer = 0
                    Dim AllCount As Integer = 0
                    Dim PI4 As Integer = 0
                    Dim PI7 As Integer = 0
                    Dim PI10 As Integer = 0

                    ' Tooth numbers are built as quadrant times ten plus position, giving 11–18,
                    ' 21–28, 31–38 and 41–48 within the 1–50 arrays.
                    For AtLp As Integer = 1 To 4
                        For TLp As Integer = 1 To 8
                            Dim TNo As Integer = AtLp * 10 + TLp
                            ' Only teeth marked 1 or 2 are counted, so a position that KENSASHI
                            ' set to "3" is left out of every total.
                            If pi.Kensashi(TNo) = 1 Or pi.Kensashi(TNo) = 2 Then
                                ToothCount = ToothCount + 1
                                ' AllCount adds the number of sites the mode measures: a Mode4
                                ' tooth adds 4, and ten Mode6 teeth give 60.
                                Select Case pi.PMode
                                    Case PocketModeEnum.Mode1
                                        AllCount = AllCount + 1
                                    Case PocketModeEnum.Mode4
                                        AllCount = AllCount + 4
                                    Case PocketModeEnum.Mode6
                                        AllCount = AllCount + 6
                                End Select

                                ' In Bui mode each of the six sites counts once when it shows
                                ' Syuketsu or Haino. Otherwise site 1 alone decides and adds the
                                ' full mode count; for example, a Mode4 tooth with site 1 marked
                                ' adds 4.
                                If pi.BMode = PocketBloodModeEnum.PocketBloodBui Then
                                    For OBLp As Integer = 1 To 6
                                        If (pi.Syuketsu(OBLp, TNo) = 1 Or pi.Haino(OBLp, TNo) = 1) Then
                                            PI10 = PI10 + 1
                                        End If
                                    Next
                                Else
                                    If (pi.Syuketsu(1, TNo) = 1 Or pi.Haino(1, TNo) = 1) Then
                                        Select Case pi.PMode
                                            Case PocketModeEnum.Mode1
                                                PI10 = PI10 + 1
                                            Case PocketModeEnum.Mode4
                                                PI10 = PI10 + 4
                                            Case PocketModeEnum.Mode6
                                                PI10 = PI10 + 6
                                        End Select
                                    End If
                                End If
                                ' PI4 and PI7 always look at all six site slots, whatever the
                                ' mode, and a value above 6 is counted in both.
                                For OBLp As Integer = 1 To 6
                                    If pi.Pocket(OBLp, TNo) > 3 Then
                                        PI4 = PI4 + 1
                                    End If
                                    If pi.Pocket(OBLp, TNo) > 6 Then
                                        PI7 = PI7 + 1
                                    End If
                                Next

                            End If
                        Next
                    Next

                    pi.AllCount = AllCount
                    pi.ToothCount = ToothCount
                    ' Percentages are computed only when some site was counted, which avoids
                    ' division by zero. Example: PI4 of 15 over AllCount 60 gives 25. With no
                    ' counted teeth the percentage fields keep the values a new PocketItem holds.
                    If AllCount > 0 Then
                        pi.PI4 = (PI4 / AllCount) * 100
                        pi.PI7 = (PI7 / AllCount) * 100
                        pi.BOP = (PI10 / AllCount) * 100
                    End If
                    pi.Count4 = PI4
                    pi.Count7 = PI7
                    pi.Countb = PI10

                    ' The file name carries only the exam date, so two rows for one patient on the
                    ' same day write to the same file and the later row wins.
                    Dim sPath = Path.Combine(gr.GetPatientFolder(KNo), "Clinical\POCKET" & pi.Kensabi.ToString("yyyyMMdd") & ".xml")
                    If GlobalRegistry.NXmlClass.SaveXmlClass(sPath, pi, GetType(PocketItem), False) = False Then
                        ' A failed save is logged only when the patient number is found in KLst;
                        ' otherwise the failure leaves no log line and does not set ErrFlg.
                        Dim ki = KLst.Where(Function(n) n.KaruteNo = KNo).FirstOrDefault
                        If Not ki Is Nothing Then
                            Dim sb As New StringBuilder
                            sb.Append("（ポケット）")
                            sb.Append(ki.KanjyaMei)
                            sb.Append("(")
                            sb.Append(ki.KaruteNo)
                            sb.Append(")の")
                            sb.Append(pi.Kensabi.ToString("yyyy/MM/dd"))
                            sb.Append("データを保存できませんでした")
                            Log.WriteLine(sb.ToString)
                            ErrFlg = True
                        End If
                    Else
                        ' After a successful save the file's modified time is set to the exam date
                        ' instead of the conversion time.
                        Dim FI As New FileInfo(sPath)
                        FI.LastWriteTime = pi.Kensabi
                    End If
                    PB.Value += 1
                    ' DoEvents lets the form repaint the status label and progress bar during a
                    ' long loop on the UI thread.
                    Application.DoEvents()
                Next

            End If
            oleConn.CloseConnection()
        End Using

        ' Returns True whenever the method finishes; callers learn of save failures only through
        ' ErrFlg and Log.
        Return True

    End Function

    ''' <summary>
    ''' Reads the active PERSON rows and sorts each one by KUBUN: 1 goes into Ishi and 2 goes into
    ''' Eiseishi, keyed by KANRI_ID with MEISYO as the value. Rows with any other KUBUN are ignored
    ''' but still advance the bar.
    ''' </summary>
    Private Function TantoImport() As Boolean
        Dim Chg As Boolean = False

        Using oleConn As New NOleDb("provider=microsoft.jet.oledb.4.0;data source=" & NFil.GetFullPath(NDFolder, "IIN.mdb") & ";Jet OLEDB:Database Password=YOUR_DB_PASSWORD;")
            Dim dt As DataTable = oleConn.GetDataTable("SELECT * FROM PERSON WHERE MUKO_FLG = 0")
            If Not dt Is Nothing Then
                LblStatus.Text = "担当者をコンバート中です"
                PB.Maximum = dt.Rows.Count + 1
                PB.Value = 0
                For Each dr As DataRow In dt.Rows
                    If NGetSqlObject.SetInteger(dr("KUBUN")) = 1 Then
                        Ishi.Add(NGetSqlObject.SetInteger(dr("KANRI_ID")), NGetSqlObject.SetString(dr("MEISYO")))
                        ' When CheckEXTTanto returns False for this kind and name, a new active
                        ' TantosyaItem is appended to BS.Tantosya and the settings are marked
                        ' changed.
                        If CheckEXTTanto(1, NGetSqlObject.SetString(dr("MEISYO"))) = False Then
                            Dim ti = New TantosyaItem
                            ti.Kbn = TantosyaEnum.Dr
                            ti.Meisyo = NGetSqlObject.SetString(dr("MEISYO"))
                            ti.Muko = False
                            BS.Tantosya.Add(ti)
                            Chg = True
                        End If
                    ElseIf NGetSqlObject.SetInteger(dr("KUBUN")) = 2 Then
                        Eiseishi.Add(NGetSqlObject.SetInteger(dr("KANRI_ID")), NGetSqlObject.SetString(dr("MEISYO")))
                        If CheckEXTTanto(2, NGetSqlObject.SetString(dr("MEISYO"))) = False Then
                            Dim ti = New TantosyaItem
                            ti.Kbn = TantosyaEnum.Dh
                            ti.Meisyo = NGetSqlObject.SetString(dr("MEISYO"))
                            ti.Muko = False
                            BS.Tantosya.Add(ti)
                            Chg = True
                        End If
                    End If
                    PB.Value += 1
                    Application.DoEvents()
                Next
            End If
            oleConn.CloseConnection()
        End Using

        ' BS.xml is rewritten once, after all rows are read, and only if at least one staff member
        ' was added.
        If Chg = True Then
            If GlobalRegistry.NXmlClass.SaveXmlClass(Path.Combine(gr.GetBaseFolder, "BS.xml"), BS, GetType(BaseSettingInfo), True) = False Then
                Log.WriteLine("例外エラーにより標準設定を保存できませんでした。一部の担当者が表示されない可能性があります")
                ErrFlg = True
            End If
        End If
        ' Returns True on every path that reaches the end; a failed settings save is signalled
        ' through ErrFlg and the log.
        Return True
    End Function


#End Region

End Class
