' Converts patient data from the Jet OLE DB database Kanjya.mdb in NDFolder into the program's own
' patient records. First, for each of three MONSHIN lookup tables, it adds any active names not
' yet present to the matching XML master list, and rewrites that file only when something was
' added. It then reads every active KANJYA row, checks its chart number and builds a KanjyaItem,
' with referrer, staff and an optional questionnaire MonshinItem. Each item is added to KLst and
' KanjyaList and passed to gr.SetKanjya, and to gr.SetCSV when ChkCSV is checked. Per-row problems
' are logged and set ErrFlg without stopping the run, and a progress bar with DoEvents keeps the
' form responsive.
Imports System.Data.OleDb
Imports BaseSetting.Common.Setting
Imports Cyvinex.GlobalRegistry

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Returns True whenever it reaches the end, so callers learn of problems only through Log and
    ''' ErrFlg.
    ''' </summary>
    Private Function KanjyaConvert() As Boolean
        Using nd As New NOleDb("provider=microsoft.jet.oledb.4.0;data source=" & System.IO.Path.Combine(NDFolder, "Kanjya.mdb"))
            ' A failed open sets ErrFlg but does not leave the method; the DataTable results below
            ' are checked for Nothing before use.
            If nd.Status = False Then
                Log.WriteLine("患者データ(Kanjya.mdb)を開けませんでした")
                ErrFlg = True
            End If
            ' The same mi value picks both the XML file MonshinS{mi}.xml and the table
            ' MONSHIN{mi}, which keeps each master paired with its source table.
            For mi As Integer = 1 To 3
                Dim bm2 As List(Of BikoMasterItem) = Nothing

                Dim xn As String = ""
                Select Case mi
                    Case 1
                        xn = System.IO.Path.Combine(gr.GetBaseFolder(), "Master\MonshinS1.xml")
                    Case 2
                        xn = System.IO.Path.Combine(gr.GetBaseFolder(), "Master\MonshinS2.xml")
                    Case 3
                        xn = System.IO.Path.Combine(gr.GetBaseFolder(), "Master\MonshinS3.xml")
                End Select

                bm2 = NXmlClass.LoadXmlClass(xn, GetType(List(Of BikoMasterItem)))

                ' A Nothing result is replaced by an empty list, so the merge below starts from no
                ' entries and every table name gets added.
                If bm2 Is Nothing Then
                    bm2 = New List(Of BikoMasterItem)
                End If

                ' The table name is built from mi, so mi = 2 reads MONSHIN2. Only rows with
                ' MUKO_FLG = 0 are read, in SORT_NO order, and new names are appended in that
                ' order.
                Dim dt As DataTable = nd.GetDataTable("SELECT * FROM MONSHIN" & mi & " WHERE MUKO_FLG = 0 ORDER BY SORT_NO ")

                Dim kakikomu As Boolean = False
                If dt IsNot Nothing Then
                    For Each rw As DataRow In dt.Rows
                        ' Matching is by exact Meisyo text. Existing entries are never changed or
                        ' removed. Example: XML holds A and B, the table holds B and C, so the
                        ' list becomes A, B, C and kakikomu turns True.
                        Dim dr As IEnumerable(Of BikoMasterItem) = bm2.Where(Function(d) d.Meisyo = NGetSqlObject.SetString(rw("MEISYO")))
                        Dim bm As BikoMasterItem = dr.FirstOrDefault

                        If bm Is Nothing Then
                            bm = New BikoMasterItem
                            bm.Meisyo = NGetSqlObject.SetString(rw("MEISYO"))
                            bm2.Add(bm)
                            kakikomu = True
                        End If
                    Next
                End If

                ' The file is saved only when at least one name was appended, so an unchanged
                ' master is not rewritten.
                If kakikomu Then
                    If NXmlClass.SaveXmlClass(xn, bm2, GetType(List(Of BikoMasterItem)), False) = False Then
                        ' The message names the master for mi: 1 eating habits, 2 toothbrushing
                        ' habits, 3 planned treatment and other.
                        Select Case mi
                            Case 1
                                Log.WriteLine("食生活習慣マスタを保存できませんでした")
                            Case 2
                                Log.WriteLine("歯磨き習慣マスタを保存できませんでした")
                            Case 3
                                Log.WriteLine("治療予定その他マスタを保存できませんでした")
                        End Select
                        ErrFlg = True
                    End If
                End If
            Next

            LblStatus.Text = "患者データをコンバート中です"

            '患者マスタをコンバート
            Dim ds As DataTable = nd.GetDataTable("SELECT * FROM KANJYA WHERE MUKO_FLG = 0 ")
            If ds IsNot Nothing Then

                ' Maximum is one more than the row count, so PB.Value, which rises at most once
                ' per row, stays within range.
                PB.Maximum = ds.Rows.Count + 1
                PB.Value = 0

                'フィールドデータを順次呼び出します 
                For Each dr As DataRow In ds.Rows
                    Try

                        ' The row with code 1 and chart number SAMPLE is skipped without a log
                        ' entry.
                        If NGetSqlObject.SetInteger(dr.Item("KANJYA_CODE")) = 1 And _
                           NGetSqlObject.SetString(dr.Item("KARUTE_NO")) = "SAMPLE" Then
                            Continue For
                        End If

                        ' A blank chart number is rejected with the same log text used for
                        ' non-numeric ones.
                        If NGetSqlObject.SetString(dr.Item("KARUTE_NO")) = "" Then
                            Log.WriteLine("カルテ番号：" & NGetSqlObject.SetString(dr.Item("KARUTE_NO")) & "は、数値でない為コンバートできません")
                            ErrFlg = True
                            Continue For
                        End If

                        If Not IsNumeric(NGetSqlObject.SetString(dr.Item("KARUTE_NO"))) Then
                            Log.WriteLine("カルテ番号：" & NGetSqlObject.SetString(dr.Item("KARUTE_NO")) & "は、数値でない為コンバートできません")
                            ErrFlg = True
                            Continue For
                        End If


                        Dim kj As New KanjyaItem

                        kj.OldCode = NGetSqlObject.SetInteger(dr.Item("KANJYA_CODE"))
                        kj.KanjyaMei = NGetSqlObject.SetString(dr.Item("KANJYA_MEI"))
                        ' The chart number is narrowed to half-width and passed through
                        ' gr.GetPatientNo. It is then trimmed and stripped of CR, LF, NUL and tab,
                        ' so the stored number carries no embedded control characters.
                        kj.KaruteNo = gr.GetPatientNo(StrConv(NGetSqlObject.SetString(dr.Item("KARUTE_NO")), vbNarrow))
                        kj.KaruteNo = Trim(kj.KaruteNo)
                        kj.KaruteNo = Replace(kj.KaruteNo, vbCr, "")
                        kj.KaruteNo = Replace(kj.KaruteNo, vbLf, "")
                        kj.KaruteNo = Replace(kj.KaruteNo, vbNullChar, "")
                        kj.KaruteNo = Replace(kj.KaruteNo, vbTab, "")

                        ' Widening first and then converting to katakana turns half-width kana or
                        ' hiragana into full-width katakana.
                        kj.Furigana = StrConv(NGetSqlObject.SetString(dr.Item("FURIGANA")), vbWide)
                        kj.Furigana = StrConv(kj.Furigana, VbStrConv.Katakana)
                        kj.Sex = NGetSqlObject.SetInteger(dr.Item("SEIBETU"))
                        kj.ZIP = NGetSqlObject.SetString(dr.Item("YUBIN_BANGO"))

                        Dim j1 As String = NGetSqlObject.SetString(dr.Item("JYUSYO1"))

                        Dim j1_1 As String = ""
                        Dim j1_2 As String = ""
                        ' The first address line is split into J1 and J2, while JYUSYO2 and
                        ' JYUSYO3 move down to J3 and J4.
                        gr.JyusyoSplitter(j1, j1_1, j1_2)

                        kj.J1 = j1_1
                        kj.J2 = j1_2

                        kj.J3 = NGetSqlObject.SetString(dr.Item("JYUSYO2"))
                        kj.J4 = NGetSqlObject.SetString(dr.Item("JYUSYO3"))


                        kj.TEL = NGetSqlObject.SetString(dr.Item("TEL"))

                        kj.TEL2 = NGetSqlObject.SetString(dr.Item("TEL2"))
                        kj.Mail = NGetSqlObject.SetString(dr.Item("Mail"))

                        kj.Biko = NGetSqlObject.SetString(dr.Item("BIKO"))
                        kj.Tanjyobi = NGetSqlObject.SetDate(dr.Item("SEINENGAPI"))

                        ' Age is computed only when a birth date was read, that is, when Tanjyobi
                        ' differs from the default Date.
                        If kj.Tanjyobi <> Nothing Then
                            kj.Nenrei = CInt(gr.GetAge(kj.Tanjyobi))
                        End If

                        Dim SKBan As Integer = NGetSqlObject.SetInteger(dr.Item("SYOKAISYA_CODE"))
                        ' A referrer code above zero is looked up as another row of KANJYA, with
                        ' no MUKO_FLG filter. The name and converted chart number are copied only
                        ' when that row exists.
                        If SKBan > 0 Then
                            Dim dr2 As DataRow = nd.GetDataRow("SELECT KANJYA_MEI ,KARUTE_NO FROM KANJYA WHERE KANJYA_CODE = " & SKBan)
                            If dr2 IsNot Nothing Then
                                kj.Syokaisya = NGetSqlObject.SetString(dr2.Item("KANJYA_MEI"))
                                kj.SyokaisyaKarute = gr.GetPatientNo(StrConv(NGetSqlObject.SetString(dr2.Item("KARUTE_NO")), vbNarrow))
                            End If
                        End If

                        ' GetTanto gets kind 1 for the TANTO_ISHI_CODE column and kind 2 for
                        ' TANTO_EISEISHI_CODE.
                        kj.TantoIshi = GetTanto(1, NGetSqlObject.SetInteger(dr.Item("TANTO_ISHI_CODE")))
                        kj.TantoEiseishi = GetTanto(2, NGetSqlObject.SetInteger(dr.Item("TANTO_EISEISHI_CODE")))

                        ' The item goes into KLst and KanjyaList, which maps old code to chart
                        ' number, before the questionnaire is read and before SetKanjya. A later
                        ' save failure therefore leaves it in both.
                        KLst.Add(kj)
                        KanjyaList.Add(kj.OldCode, kj.KaruteNo)

                        ' A single active MONSHIN row for this patient's old code supplies the
                        ' questionnaire. Without one, kj.Monshin is not set here.
                        Dim ds2 As DataRow = nd.GetDataRow("SELECT * FROM MONSHIN WHERE MUKO_FLG = 0 AND KANJYA_NO = " & kj.OldCode)
                        If ds2 IsNot Nothing Then
                            Dim ms As MonshinItem = Nothing

                            If ms Is Nothing Then
                                ms = New MonshinItem
                            End If

                            ' Integer columns become flags through <> 0, so any nonzero value, 1
                            ' or otherwise, reads as True.
                            ms.HaburashiSyukan1 = NGetSqlObject.SetInteger(ds2.Item("HABURASHI0")) <> 0
                            ms.HaburashiSyukan2 = NGetSqlObject.SetInteger(ds2.Item("HABURASHI1")) <> 0
                            ms.HaburashiSyukan3 = NGetSqlObject.SetInteger(ds2.Item("HABURASHI2")) <> 0
                            ms.HaburashiSyukan4 = NGetSqlObject.SetInteger(ds2.Item("HABURASHI3")) <> 0
                            ms.HaburashiSyukan5 = NGetSqlObject.SetInteger(ds2.Item("HABURASHI4")) <> 0

                            ' Blank or non-numeric brushing time becomes 0, while text such as "5"
                            ' becomes 5.
                            If NGetSqlObject.SetString(ds2.Item("HABURASHI_TIME")) = "" Then
                                ms.HaburashiJikan = 0
                            ElseIf Not IsNumeric(NGetSqlObject.SetString(ds2.Item("HABURASHI_TIME"))) Then
                                ms.HaburashiJikan = 0
                            Else
                                ms.HaburashiJikan = CInt(NGetSqlObject.SetString(ds2.Item("HABURASHI_TIME")))
                            End If
                            ms.HaburashiSyurui1 = NGetSqlObject.SetInteger(ds2.Item("OTHER_HABURASHI0")) <> 0
                            ms.HaburashiSyurui2 = NGetSqlObject.SetInteger(ds2.Item("OTHER_HABURASHI1")) <> 0
                            ms.HaburashiSyurui3 = NGetSqlObject.SetInteger(ds2.Item("OTHER_HABURASHI2")) <> 0

                            ms.ChiryoCIn = NGetSqlObject.SetInteger(ds2.Item("CHIRYO0")) <> 0
                            ms.ChiryoCC = NGetSqlObject.SetInteger(ds2.Item("CHIRYO1")) <> 0
                            ms.ChiryoCP = NGetSqlObject.SetInteger(ds2.Item("CHIRYO2")) <> 0
                            ms.ChiryoP = NGetSqlObject.SetInteger(ds2.Item("CHIRYO3")) <> 0
                            ms.ChiryoB = NGetSqlObject.SetInteger(ds2.Item("CHIRYO4")) <> 0
                            ms.ChiryoOther = NGetSqlObject.SetString(ds2.Item("CHIRYO_TEXT"))
                            ' The stored category is shifted up by one, so 0 in SYUKAN0 becomes
                            ' KansyokuKbn 1.
                            ms.KansyokuKbn = NGetSqlObject.SetInteger(ds2.Item("SYUKAN0")) + 1


                            ms.SyukantekiInryoFlg = NGetSqlObject.SetInteger(ds2.Item("SYUKAN1")) <> 0
                            ' SYUKAN2 sets both the patient's KitsuenFlg and the questionnaire's
                            ' Kitsuen2Flg.
                            kj.KitsuenFlg = NGetSqlObject.SetInteger(ds2.Item("SYUKAN2")) <> 0
                            ms.Kitsuen2Flg = NGetSqlObject.SetInteger(ds2.Item("SYUKAN2")) <> 0

                            ms.SyukantekiInryoString = NGetSqlObject.SetString(ds2.Item("SYUKAN1_TEXT"))
                            ms.KitsuenString = NGetSqlObject.SetString(ds2.Item("SYUKAN2_TEXT"))
                            ms.SuiminJikan = NGetSqlObject.SetInteger(ds2.Item("SYUKAN3_TEXT"))


                            ' The KIO medical-history columns and KUSURI_TEXT are stored on the
                            ' patient, not on the questionnaire.
                            kj.ShinzoFlg = NGetSqlObject.SetInteger(ds2.Item("KIO0")) <> 0
                            kj.KanzoFlg = NGetSqlObject.SetInteger(ds2.Item("KIO1")) <> 0
                            kj.TonyobyoFlg = NGetSqlObject.SetInteger(ds2.Item("KIO2")) <> 0
                            kj.KoketsuatsuFlg = NGetSqlObject.SetInteger(ds2.Item("KIO3")) <> 0
                            kj.Othershikan = NGetSqlObject.SetString(ds2.Item("KIO4_TEXT"))
                            kj.YotyuiyakuString = NGetSqlObject.SetString(ds2.Item("KUSURI_TEXT"))


                            ' MOKUHYO sets Kitsuen3Flg, and the two goal texts go to Syokuseikatsu
                            ' and Haburashi.
                            ms.Kitsuen3Flg = NGetSqlObject.SetInteger(ds2.Item("MOKUHYO")) <> 0
                            ms.Syokuseikatsu = NGetSqlObject.SetString(ds2.Item("MOKUHYO1_TEXT"))
                            ms.Haburashi = NGetSqlObject.SetString(ds2.Item("MOKUHYO2_TEXT"))


                            kj.Monshin = ms
                        End If

                        ' A failed save is logged with name and chart number, and the loop goes on
                        ' to the next patient.
                        If gr.SetKanjya(kj) = False Then
                            Log.WriteLine("（患者マスタ）" & kj.KanjyaMei & "(" & kj.KaruteNo & ")の患者データをコンバートできませんでした")
                            ErrFlg = True
                        End If


                        ' CSV output is attempted only when the checkbox is checked, and its
                        ' failure is logged separately from the master save.
                        If ChkCSV.Checked = True Then
                            If gr.SetCSV(kj) = False Then
                                Log.WriteLine("（患者マスタ）" & kj.KanjyaMei & "(" & kj.KaruteNo & ")のCSVファイルを保存できませんでした")
                                ErrFlg = True
                            End If
                        End If

                    Catch ex As Exception
                        ' Any exception within a row is logged by chart number and sets ErrFlg, so
                        ' one bad row does not end the conversion.
                        Log.WriteLine("カルテ番号：" & NGetSqlObject.SetString(dr.Item("KARUTE_NO")) & "は、エラーの為コンバートできません")
                        ErrFlg = True
                    End Try

                    ' Rows that raised an exception still advance the bar, but rows skipped with
                    ' Continue For jump past this step and do not.
                    PB.Value += 1
                    System.Windows.Forms.Application.DoEvents()
                Next
            End If

            ' The connection is closed explicitly before the Using block disposes nd.
            nd.CloseConnection()

        End Using
        Return True
    End Function

End Class
