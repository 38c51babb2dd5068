' Converts quotation data from the Estimate.mdb Access database into the application's XML files.
' When KanjyaCode is 0, the title, unit-price and remarks tables are first merged into their XML
' master lists, adding only names not already present. Then each active header row, with its
' detail rows, becomes one QuotationDataItem saved under the patient's folder. Save failures do
' not stop the run: they go to Log and set ErrFlg, while PB advances for each processed header.
Imports BaseSetting
Imports System.IO
Imports FIO = System.IO
Imports Leadtools
Imports Leadtools.Codecs

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True whenever it runs to the end, so callers must check ErrFlg and the log to learn
    ''' whether any file failed to save.
    ''' </summary>
    Private Function Quotation() As Boolean
        Dim Modify As Boolean = False

        Dim QKL As List(Of BikoMasterItem) = GlobalRegistry.NXmlClass.LoadXmlClass(FIO.Path.Combine(gr.GetBaseFolder(), "Master\QuotationKbn.xml"), GetType(List(Of BikoMasterItem)))
        Dim QML As List(Of QuotationMasterItem) = GlobalRegistry.NXmlClass.LoadXmlClass(FIO.Path.Combine(gr.GetBaseFolder(), "Master\QuotationMaster.xml"), GetType(List(Of QuotationMasterItem)))
        Dim QBL As List(Of BikoMasterItem) = GlobalRegistry.NXmlClass.LoadXmlClass(FIO.Path.Combine(gr.GetBaseFolder(), "Master\QuotationBiko.xml"), GetType(List(Of BikoMasterItem)))
        Dim QTL As List(Of BikoMasterItem) = GlobalRegistry.NXmlClass.LoadXmlClass(FIO.Path.Combine(gr.GetBaseFolder(), "Master\QuotationTitle.xml"), GetType(List(Of BikoMasterItem)))

        ' A Nothing result from loading is replaced by an empty list, so the merges below can
        ' always add to and save a list.
        If QKL Is Nothing Then
            QKL = New List(Of BikoMasterItem)
        End If
        If QML Is Nothing Then
            QML = New List(Of QuotationMasterItem)
        End If
        If QBL Is Nothing Then
            QBL = New List(Of BikoMasterItem)
        End If
        If QTL Is Nothing Then
            QTL = New List(Of BikoMasterItem)
        End If

        Using db As New NOleDb("provider=microsoft.jet.oledb.4.0;data source=" & FIO.Path.Combine(NDFolder, "Estimate.mdb"))
            LblStatus.Text = "見積データをコンバート中です"

            ' Master merging runs only for a full conversion (KanjyaCode 0); a single-patient run
            ' imports only that patient's quotations.
            If KanjyaCode = 0 Then
                ' The category "その他" is ensured here because every unit-price item imported below
                ' is assigned to it.
                Dim qrk = From p In QKL Where p.Meisyo = "その他"
                If qrk.FirstOrDefault Is Nothing Then
                    Dim qki As New BikoMasterItem
                    qki.Meisyo = "その他"

                    QKL.Add(qki)
                    If GlobalRegistry.NXmlClass.SaveXmlClass(FIO.Path.Combine(gr.GetBaseFolder(), "Master\QuotationKbn.xml"), QKL, GetType(List(Of BikoMasterItem)), False) = False Then
                        Log.WriteLine("見積マスタ区分を保存できませんでした")
                        ErrFlg = True
                    End If
                End If

                ' Only active rows (MUKO_FLG = 0) are read, in SORT_NO order, so new names are
                ' appended in the source's display order.
                Dim dt As DataTable = db.GetDataTable("SELECT * FROM TITLE WHERE MUKO_FLG = 0 ORDER BY SORT_NO ")

                If dt IsNot Nothing Then
                    For Each dr As DataRow In dt.Rows
                        ' Matching is by exact name, so an existing XML entry is kept as is and a
                        ' name repeated in the source is added once.
                        Dim qrb = From p In QTL Where p.Meisyo = NGetSqlObject.SetString(dr("MEISYO"))
                        If qrb.FirstOrDefault Is Nothing Then
                            Dim qbi As New BikoMasterItem
                            qbi.Meisyo = NGetSqlObject.SetString(dr("MEISYO"))

                            QTL.Add(qbi)
                            Modify = True
                        End If
                    Next

                    If Modify = True Then
                        If GlobalRegistry.NXmlClass.SaveXmlClass(FIO.Path.Combine(gr.GetBaseFolder(), "Master\QuotationTitle.xml"), QTL, GetType(List(Of BikoMasterItem)), False) = False Then
                            Log.WriteLine("見積印刷物タイトルマスタを保存できませんでした")
                            ErrFlg = True
                        End If
                    End If
                End If

                ' Modify keeps its value from the title merge, so a new title also causes the
                ' unit-price master to be rewritten.
                dt = db.GetDataTable("SELECT * FROM MASTER WHERE MUKO_FLG = 0 ORDER BY SORT_NO ")

                If dt IsNot Nothing Then
                    For Each dr As DataRow In dt.Rows
                        Dim qrq = From p In QML Where p.Meisyo = NGetSqlObject.SetString(dr("MEISYO"))
                        If qrq.FirstOrDefault Is Nothing Then
                            Dim qmi As New QuotationMasterItem
                            qmi.Meisyo = NGetSqlObject.SetString(dr("MEISYO"))
                            ' The source price rows carry no category, so each is filed under
                            ' "その他".
                            qmi.Kbn = "その他"
                            qmi.Tanka = NGetSqlObject.SetLong(dr("TANKA"))
                            qmi.Biko = NGetSqlObject.SetString(dr("BIKO"))

                            QML.Add(qmi)
                            Modify = True
                        End If
                    Next

                    If Modify = True Then
                        If GlobalRegistry.NXmlClass.SaveXmlClass(FIO.Path.Combine(gr.GetBaseFolder(), "Master\QuotationMaster.xml"), QML, GetType(List(Of QuotationMasterItem)), False) = False Then
                            Log.WriteLine("見積印刷物単価マスタを保存できませんでした")
                            ErrFlg = True
                        End If
                    End If
                End If

                dt = db.GetDataTable("SELECT * FROM BIKO WHERE MUKO_FLG = 0 ORDER BY SORT_NO ")
                ' Modify is cleared so the remarks master is saved only for its own additions.
                Modify = False

                If dt IsNot Nothing Then
                    For Each dr As DataRow In dt.Rows
                        Dim qrb = From p In QBL Where p.Meisyo = NGetSqlObject.SetString(dr("MEISYO"))
                        If qrb.FirstOrDefault Is Nothing Then
                            Dim qbi As New BikoMasterItem
                            qbi.Meisyo = NGetSqlObject.SetString(dr("MEISYO"))
                            qbi.Biko = NGetSqlObject.SetString(dr("BIKO"))
                            ' Exactly 1 gives True; any other value, including 0, gives False.
                            If NGetSqlObject.SetInteger(dr("D_FLG")) = 1 Then
                                qbi.DFlg = True
                            Else
                                qbi.DFlg = False
                            End If

                            QBL.Add(qbi)
                            Modify = True
                        End If
                    Next

                    If Modify = True Then
                        If GlobalRegistry.NXmlClass.SaveXmlClass(FIO.Path.Combine(gr.GetBaseFolder(), "Master\QuotationBiko.xml"), QBL, GetType(List(Of BikoMasterItem)), False) = False Then
                            Log.WriteLine("見積備考マスタを保存できませんでした")
                            ErrFlg = True
                        End If
                    End If
                End If
            End If

            Dim Dt0 As DataTable
            ' With KanjyaCode 0 every active header is converted; otherwise only headers whose
            ' KANJYA_NO equals KanjyaCode.
            If KanjyaCode = 0 Then
                Dt0 = db.GetDataTable("SELECT * FROM HEDA WHERE MUKO_FLG = 0 ")
            Else
                Dt0 = db.GetDataTable("SELECT * FROM HEDA WHERE MUKO_FLG = 0 AND KANJYA_NO = " & KanjyaCode)
            End If

            If Dt0 IsNot Nothing Then
                ' The maximum is one above the row count, so the bar stops short of its end after
                ' the loop; headers skipped below do not advance it.
                PB.Maximum = Dt0.Rows.Count + 1
                PB.Value = 0
                For Each DRH As DataRow In Dt0.Rows
                    Dim QDI As QuotationDataItem = New QuotationDataItem

                    ' An empty karte number from GetKanjya means the header is skipped, with no
                    ' log entry and no ErrFlg.
                    Dim Kno As String = GetKanjya(NGetSqlObject.SetInteger(DRH("KANJYA_NO")))
                    Dim Syokei As Long = 0
                    If Kno = "" Then Continue For

                    QDI.ID = NGetSqlObject.SetInteger(DRH("ID"))
                    QDI.KNo = Kno
                    QDI.Biko = NGetSqlObject.SetString(DRH("BIKO"))
                    QDI.Meisyo = "見積書"
                    QDI.Nebiki = NGetSqlObject.SetLong(DRH("NEBIKI"))
                    QDI.Sakuseibi = NGetSqlObject.SetDate(DRH("SAKUSEIBI"))
                    ' The validity deadline is not read from the source; it is set to one month
                    ' after the creation date.
                    QDI.YukoKigen = DateAdd(DateInterval.Month, 1, NGetSqlObject.SetDate(DRH("SAKUSEIBI")))

                    QDI.QI = New List(Of QuotationItem)

                    Dim DtMeisai As DataTable = db.GetDataTable("SELECT * FROM MEISAI WHERE ID = " & NGetSqlObject.SetInteger(DRH("ID")) & " ORDER BY SUB_ID")

                    If DtMeisai IsNot Nothing Then
                        For Each DRD As DataRow In DtMeisai.Rows
                            Dim QI As New QuotationItem

                            ' Detail rows with a blank name are dropped and add nothing to the
                            ' subtotal.
                            If NGetSqlObject.SetString(DRD("MEISYO")) = "" Then
                                Continue For
                            End If

                            QI.Meisyo = NGetSqlObject.SetString(DRD("MEISYO"))
                            QI.Shishiki = NGetSqlObject.SetString(DRD("SHISHIKI"))
                            QI.Biko = NGetSqlObject.SetString(DRD("BIKO"))
                            QI.Suryo = NGetSqlObject.SetInteger(DRD("SURYO"))
                            QI.Tanka = NGetSqlObject.SetLong(DRD("TANKA"))
                            ' Syokei sums quantity times unit price, e.g. 3 × 1200 adds 3600.
                            Syokei += QI.Suryo * QI.Tanka

                            QDI.QI.Add(QI)
                        Next

                    End If

                    ' The summed amounts are treated as tax-inclusive and the tax is backed out:
                    ' with a sum of 11000 and BS.Syohizei 10, Syokei becomes 11000 × 100 / 110 =
                    ' 10000.
                    QDI.Syokei = Fix(Syokei) * 100 / (100 + BS.Syohizei)
                    ' Tax is recomputed from the pre-tax subtotal: continuing the example, 10000 ×
                    ' 10 / 100 = 1000.
                    QDI.Syohizei = Fix(QDI.Syokei) * BS.Syohizei / 100
                    ' The discount comes off after tax, so with NEBIKI 500 the total is 10000 +
                    ' 1000 − 500 = 10500.
                    QDI.Gokei = QDI.Syokei + QDI.Syohizei - QDI.Nebiki

                    ' The name joins the eight-digit creation date and the header ID, so headers
                    ' for one patient on one day get distinct files when their IDs differ.
                    QDI.Filename = NFil.GetFullPath(gr.GetPatientFolder(QDI.KNo), "Clinical\QUOTATION" & QDI.Sakuseibi.ToString("yyyyMMdd") & QDI.ID & ".xml")

                    ' On failure the patient is looked up in KLst only to build the log message;
                    ' if the karte number is not there, nothing is logged and ErrFlg is left
                    ' unchanged.
                    If GlobalRegistry.NXmlClass.SaveXmlClass(QDI.Filename, QDI, GetType(QuotationDataItem), False) = False Then
                        Dim qrk = From p In KLst Where p.KaruteNo = Kno Select p
                        Dim ki As KanjyaItem = qrk.FirstOrDefault

                        If ki IsNot Nothing Then
                            Dim sb As New Text.StringBuilder
                            sb.Append("（見積書）")
                            sb.Append(ki.KanjyaMei)
                            sb.Append("(")
                            sb.Append(ki.KaruteNo)
                            sb.Append(")の")
                            sb.Append(QDI.Sakuseibi.ToString("yyyy/MM/dd"))
                            sb.Append("データを保存できませんでした")

                            Log.WriteLine(sb.ToString)
                            ErrFlg = True
                        End If
                    Else
                        ' After a successful save the file's modification time is set to the
                        ' creation date instead of the conversion time.
                        Dim fi As New FileInfo(QDI.Filename)
                        fi.LastWriteTime = QDI.Sakuseibi
                    End If

                    PB.Value += 1
                    ' DoEvents lets the form repaint the status label and progress bar during the
                    ' long loop.
                    Application.DoEvents()
                Next
            End If

            db.CloseConnection()
        End Using

        Return True
    End Function

End Class
