' Converts master data from three Jet databases under NDFolder (Kusuri.mdb, Letter.mdb and
' Pamphlet.mdb) into XML master files beneath the base folder, merging into whatever XML was
' already there. Each function loads its existing lists, reads only rows with MUKO_FLG = 0,
' appends rows that have no matching entry and writes the lists back, leaving existing entries
' unchanged. In Medi the order matters: usages are converted before medicines and medicines before
' sets, because the dictionaries du and dm built along the way translate database IDs into the new
' entries. Save failures go to Log and set ErrFlg instead of stopping the run, so every function
' that reaches its end returns True.
Imports System.IO
Imports Leadtools.Codecs
Imports Leadtools
Imports Cyvinex.PublicModule
Imports System.Runtime.InteropServices

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Converts the medicine data of Kusuri.mdb in five passes (usage, title, remark, medicine,
    ''' set), each saved to its own XML file before the next starts.
    ''' </summary>
    Private Function Medi() As Boolean

        ' The Medicine subfolder receives the JPEG images written in the medicine pass, so it is
        ' created up front; any exception from creating it is ignored here.
        If Not NFol.FolderExt(NFil.GetFullPath( _
                              gr.GetBaseFolder, _
                              "Master\Medicine")) Then
            Try
                IO.Directory.CreateDirectory(NFil.GetFullPath( _
                              gr.GetBaseFolder, _
                              "Master\Medicine"))
            Catch ex As Exception
            End Try
        End If

        '用法マスタコンバート 
        Dim du As New Dictionary(Of Integer, MedicineYoho)
        ' du maps a database YOHO_ID to its usage entry and dm maps a KUSURI_ID to the medicine
        ' master ID; both are filled only by rows read in this run and are consumed by the
        ' medicine and set passes.
        Dim dm As New Dictionary(Of Integer, Integer)
        Dim lyo As List(Of MedicineYoho) = _
            GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder, "Master\MedicineYoho.xml"), _
                GetType(List(Of MedicineYoho)))
        ' A Nothing result from loading is replaced by an empty list, so every row is then treated
        ' as new.
        If lyo Is Nothing Then
            lyo = New List(Of MedicineYoho)
        End If
        '備考マスタロード
        Dim lb As List(Of BikoMasterItem) = _
            GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder, "Master\MedicineBiko.xml"), _
                GetType(List(Of BikoMasterItem)))
        If lb Is Nothing Then lb = New List(Of BikoMasterItem)
        Dim lt As List(Of BikoMasterItem) = _
            GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder, "Master\MedicineTitle.xml"), _
                GetType(List(Of BikoMasterItem)))
        If lt Is Nothing Then lt = New List(Of BikoMasterItem)

        Dim mm As MedicineMaster = _
            GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder, "Master\MedicineMaster.xml"), _
                GetType(MedicineMaster))
        If mm Is Nothing Then
            mm = New MedicineMaster
        End If
        ' Items may be Nothing after loading; the Where lookup in the medicine pass needs a list
        ' to search.
        If mm.Items Is Nothing Then
            mm.Items = New List(Of MedicineMasterItem)
        End If

        Dim lms As List(Of MedicineSet) = _
           GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder, "Master\MedicineSet.xml"), _
               GetType(List(Of MedicineSet)))
        If lms Is Nothing Then
            lms = New List(Of MedicineSet)
        End If


        ' The connection stays open across all five passes because the set pass issues further
        ' queries per header row.
        Using ole As New NOleDb("provider=microsoft.jet.oledb.4.0;data source=" & _
                                 Path.Combine(NDFolder, "Kusuri.mdb"))

            LblStatus.Text = "薬剤情報用法マスタ情報をコンバート中です"
            Dim dt As System.Data.DataTable = _
                ole.GetDataTable("SELECT * FROM YOHO WHERE MUKO_FLG = 0 ")
            If dt IsNot Nothing Then
                For Each r As DataRow In dt.Rows
                    ' A usage counts as already registered when both its name and its count match;
                    ' the unit is not compared.
                    Dim e As MedicineYoho = lyo.Where( _
                        Function(a) _
                            a.Yoho = NGetSqlObject.SetString(r("YOHO_NAME")) AndAlso _
                            a.YohoKaisu = NGetSqlObject.SetInteger(r("YOHO_KAISU"))).FirstOrDefault
                    ' Both branches add YOHO_ID to du, and Dictionary.Add throws on a repeated
                    ' key, so each YOHO_ID must occur only once among the active rows.
                    If e Is Nothing Then
                        Dim w As New MedicineYoho
                        w.Yoho = NGetSqlObject.SetString(r("YOHO_NAME"))
                        w.YohoKaisu = NGetSqlObject.SetInteger(r("YOHO_KAISU"))
                        ' YOHO_KBN 0, 1 and 2 choose the unit; any other value leaves SyohoTani at
                        ' its default.
                        Select Case NGetSqlObject.SetInteger(r("YOHO_KBN"))
                            Case 0
                                w.SyohoTani = "日分"
                            Case 1
                                w.SyohoTani = "回分"
                            Case 2
                                w.SyohoTani = "個"
                        End Select
                        '既に登録されているか調べ、無かったら登録
                        lyo.Add(w)
                        'SQLに登録されていた用法IDと用法のマッチングを作る
                        du.Add(NGetSqlObject.SetInteger(r("YOHO_ID")), w)
                    Else
                        '既に登録されていた時も更新してるかもしれないのでマッチング追加
                        du.Add(NGetSqlObject.SetInteger(r("YOHO_ID")), e)
                    End If
                Next
                ' Saved whenever the query returned a table, even when no row was new, unlike
                ' Letter and Pam, which save only a non-empty list.
                If Not GlobalRegistry.NXmlClass.SaveXmlClass( _
                    NFil.GetFullPath(gr.GetBaseFolder, "Master\MedicineYoho.xml"), lyo, GetType(List(Of MedicineYoho)), False) Then
                    Log.WriteLine("（薬剤情報）用法マスタをコンバートできません")
                    ErrFlg = True
                End If
            End If
            LblStatus.Text = "薬剤情報タイトルマスタ情報をコンバート中です"
            ' Because of ORDER BY SORT_NO, new titles are appended after the existing ones in
            ' database sort order.
            dt = ole.GetDataTable("SELECT * FROM TITLE WHERE MUKO_FLG = 0 ORDER BY SORT_NO")
            If dt IsNot Nothing Then
                For Each r As DataRow In dt.Rows
                    Dim e As BikoMasterItem = lt.Where( _
                              Function(a) _
                                  a.Meisyo = NGetSqlObject.SetString(r("MEISYO"))).FirstOrDefault
                    If e Is Nothing Then
                        Dim w As New BikoMasterItem
                        w.Meisyo = NGetSqlObject.SetString(r("MEISYO"))
                        lt.Add(w)
                    End If
                Next
                If Not GlobalRegistry.NXmlClass.SaveXmlClass( _
                    NFil.GetFullPath(gr.GetBaseFolder, "Master\MedicineTitle.xml"), lt, GetType(List(Of BikoMasterItem)), False) Then
                    Log.WriteLine("（薬剤情報）タイトルマスタをコンバートできません")
                    ErrFlg = True
                End If
            End If

            LblStatus.Text = "薬剤情報備考マスタ情報をコンバート中です"
            dt = ole.GetDataTable("SELECT * FROM BIKO WHERE MUKO_FLG = 0 ORDER BY SORT_NO")
            If dt IsNot Nothing Then
                For Each r As DataRow In dt.Rows
                    ' The key is name plus text, so one name with two different texts yields two
                    ' entries.
                    Dim e As BikoMasterItem = lb.Where( _
                          Function(a) _
                              a.Meisyo = NGetSqlObject.SetString(r("MEISYO")) AndAlso _
                              a.Biko = NGetSqlObject.SetString(r("BIKO"))).FirstOrDefault
                    If e Is Nothing Then
                        Dim w As New BikoMasterItem
                        w.Meisyo = NGetSqlObject.SetString(r("MEISYO"))
                        w.Biko = NGetSqlObject.SetString(r("BIKO"))
                        lb.Add(w)
                    End If
                Next
                If Not GlobalRegistry.NXmlClass.SaveXmlClass( _
                    NFil.GetFullPath(gr.GetBaseFolder, "Master\MedicineBiko.xml"), lb, GetType(List(Of BikoMasterItem)), False) Then
                    Log.WriteLine("（薬剤情報）備考マスタをコンバートできません")
                    ErrFlg = True
                End If

            End If

            LblStatus.Text = "薬剤情報薬マスタ情報をコンバート中です"
            ' Only rows with MODE_KBN = 1 become medicines, and only those KUSURI_IDs reach dm for
            ' the set pass.
            dt = ole.GetDataTable("SELECT * FROM MASTER WHERE MUKO_FLG = 0 AND MODE_KBN = 1 ORDER BY SORT_NO")
            If dt IsNot Nothing Then
                For Each r As DataRow In dt.Rows
                    Dim ty As MedicineKbnEnum
                    ' KBN 1, 2 and 3 select the category; other values assign nothing in this
                    ' Select.
                    Select Case NGetSqlObject.SetInteger(r("KBN"))
                        Case 1
                            '内服薬
                            ty = MedicineKbnEnum.Naifuku
                        Case 2
                            '注射薬
                            ty = MedicineKbnEnum.Injection
                        Case 3
                            ty = MedicineKbnEnum.Gaiyo
                    End Select
                    ' An existing medicine must match on name, dose, both units and category; if
                    ' any of them differs, a new entry with a new ID is created.
                    Dim e As MedicineMasterItem = mm.Items.Where( _
                        Function(a) _
                            a.Meisyo = NGetSqlObject.SetString(r("NAME")) AndAlso _
                            a.Yoryo = NGetSqlObject.SetInteger(r("YORYO")) AndAlso _
                            a.SyohoTani = NGetSqlObject.SetString(r("SYOHORYO_TANI")) AndAlso _
                            a.YoryoTani = NGetSqlObject.SetString(r("YAKUJYO_TANI")) AndAlso _
                            a.Kbn = ty).FirstOrDefault
                    If e Is Nothing Then
                        Dim w As New MedicineMasterItem
                        w.Biko1Color = GetColor(NGetSqlObject.SetLong(r("B1_FC")))
                        w.Biko2Color = GetColor(NGetSqlObject.SetLong(r("B2_FC")))
                        w.Biko3Color = GetColor(NGetSqlObject.SetLong(r("B3_FC")))
                        w.Biko1 = NGetSqlObject.SetString(r("B1_TEXT"))
                        w.Biko2 = NGetSqlObject.SetString(r("B2_TEXT"))
                        w.Biko3 = NGetSqlObject.SetString(r("B3_TEXT"))
                        ' IDs come from the stored counter, not from the list size: with MaxID 10
                        ' the next two new medicines get 11 and 12, and the counter is saved with
                        ' the master.
                        mm.MaxID += 1
                        w.ID = mm.MaxID
                        w.KaruteCode = NGetSqlObject.SetString(r("KARUTE_MEISYO"))
                        w.Kbn = ty
                        w.Meisyo = NGetSqlObject.SetString(r("NAME"))
                        w.SyohoTani = NGetSqlObject.SetString(r("SYOHORYO_TANI"))
                        ' If the row's YOHO_ID is not in du (an inactive usage, or no usage
                        ' table), the medicine keeps an empty usage.
                        If du.ContainsKey(NGetSqlObject.SetInteger(r("YOHO_ID"))) Then
                            Dim y As MedicineYoho = du(NGetSqlObject.SetInteger(r("YOHO_ID")))
                            w.Yoho = y.Yoho
                            w.YohoKaisu = y.YohoKaisu
                        End If
                        w.Yoryo = NGetSqlObject.SetInteger(r("YORYO"))
                        w.YoryoTani = NGetSqlObject.SetString(r("YAKUJYO_TANI"))
                        w.Syohoryo = NGetSqlObject.SetInteger(r("HYOJYUN_SYOHORYO"))
                        mm.Items.Add(w)

                        ' The TIFF named by KUSURI_ID is copied as a JPEG named by the new ID, and
                        ' only when no such JPEG exists yet, so rerunning does not overwrite
                        ' images.
                        If NFil.FileExt(NDFolder, "YAK\" & NGetSqlObject.SetInteger(r("KUSURI_ID")) & ".tif") And _
                            Not NFil.FileExt(gr.GetBaseFolder, "Master\Medicine\" & w.ID & ".jpg") Then
                            Dim rto As RasterImage = codec.Load(NFil.GetFullPath(NDFolder, _
                                                            "YAK\" & NGetSqlObject.SetInteger(r("KUSURI_ID")) & ".tif"))
                            ' The last argument is bits per pixel, giving 24-bit colour JPEG
                            ' output.
                            codec.Save(rto, NFil.GetFullPath(gr.GetBaseFolder, "Master\Medicine\" & w.ID & ".jpg"), RasterImageFormat.Jpeg, 24)
                        End If
                        ' Both branches record the mapping, so sets can refer to new and
                        ' already-known medicines alike; a repeated KUSURI_ID makes Dictionary.Add
                        ' throw.
                        dm.Add(NGetSqlObject.SetInteger(r("KUSURI_ID")), w.ID)
                    Else
                        dm.Add(NGetSqlObject.SetInteger(r("KUSURI_ID")), e.ID)
                    End If
                Next
                If Not GlobalRegistry.NXmlClass.SaveXmlClass( _
                    NFil.GetFullPath(gr.GetBaseFolder, "Master\MedicineMaster.xml"), mm, GetType(MedicineMaster), False) Then
                    Log.WriteLine("（薬剤情報）薬マスタをコンバートできません")
                    ErrFlg = True
                End If
            End If

            LblStatus.Text = "薬剤情報セットマスタ情報をコンバート中です"
            dt = ole.GetDataTable("SELECT * FROM SET_HEDA WHERE MUKO_FLG = 0 ORDER BY SORT_NO")
            If dt IsNot Nothing Then
                For Each r As DataRow In dt.Rows
                    ' Sets are matched by name only; a set whose name already exists is skipped
                    ' entirely, details included.
                    Dim w As MedicineSet = lms.Where( _
                         Function(a) _
                             a.Meisyo = NGetSqlObject.SetString(r("NAME"))).FirstOrDefault
                    If w Is Nothing Then
                        Dim e As New MedicineSet
                        e.Meisyo = NGetSqlObject.SetString(r("NAME"))
                        e.Items = New List(Of Integer)
                        '明細テーブルを呼ぶ
                        Dim dt2 As DataTable = _
                            ole.GetDataTable("SELECT * FROM SET_MEISAI WHERE MUKO_FLG= 0 AND HEDA_ID = " & NGetSqlObject.SetInteger(r("ID")))
                        If dt2 IsNot Nothing Then
                            For Each wr As DataRow In dt2.Rows
                                ' Detail medicines missing from dm are dropped: if a set lists
                                ' KUSURI_ID 5 and 7 but only 5 was converted, Items holds just the
                                ' ID mapped from 5.
                                If dm.ContainsKey(NGetSqlObject.SetInteger(wr("KUSURI_ID"))) Then
                                    e.Items.Add(dm(NGetSqlObject.SetInteger(wr("KUSURI_ID"))))
                                End If
                            Next
                            ' The set is added only when the detail query returned a table, but it
                            ' is added even if none of its medicines matched.
                            lms.Add(e)
                        End If
                    End If
                Next
                If Not GlobalRegistry.NXmlClass.SaveXmlClass( _
                    NFil.GetFullPath(gr.GetBaseFolder, "Master\MedicineSet.xml"), lms, GetType(List(Of MedicineSet)), False) Then
                    Log.WriteLine("（薬剤情報）セットマスタをコンバートできません")
                    ErrFlg = True
                End If
            End If
            ole.CloseConnection()
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Converts the text master of Letter.mdb into LetterBiko.xml, keeping entries already present.
    ''' </summary>
    Private Function Letter() As Boolean
        Dim lb As List(Of BikoMasterItem) = _
            GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder, "Master\LetterBiko.xml"), _
                GetType(List(Of BikoMasterItem)))
        If lb Is Nothing Then
            lb = New List(Of BikoMasterItem)
        End If

        Using ole As New NOleDb("provider=microsoft.jet.oledb.4.0;data source=" & _
                                 Path.Combine(NDFolder, "Letter.mdb"))

            LblStatus.Text = "テキストマスタ情報をコンバート中です"
            Dim dt As System.Data.DataTable = _
                ole.GetDataTable("SELECT * FROM COMMENT WHERE MUKO_FLG = 0 ORDER BY SORT_NO")
            If dt IsNot Nothing Then
                For Each r As DataRow In dt.Rows
                    ' Matched by title alone, so a row whose title exists but whose COMMENT
                    ' differs is skipped and the stored text is kept.
                    Dim e As BikoMasterItem = lb.Where( _
                          Function(a) _
                              a.Meisyo = NGetSqlObject.SetString(r("MEISYO"))).FirstOrDefault
                    If e Is Nothing Then
                        Dim w As New BikoMasterItem
                        w.Meisyo = NGetSqlObject.SetString(r("MEISYO"))
                        w.Biko = NGetSqlObject.SetString(r("COMMENT"))
                        lb.Add(w)
                    End If
                Next
            End If
            ' An empty list is never written, so with no stored entries and no rows the XML file
            ' is left untouched.
            If lb.Count > 0 Then
                If Not GlobalRegistry.NXmlClass.SaveXmlClass( _
                    NFil.GetFullPath(gr.GetBaseFolder, "Master\LetterBiko.xml"), lb, GetType(List(Of BikoMasterItem)), False) Then
                    Log.WriteLine("（はがき）テキストマスタをコンバートできません")
                    ErrFlg = True
                End If
            End If
            ole.CloseConnection()
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Converts the title and text masters of Pamphlet.mdb into PLTitle.xml and PamphletBiko.xml,
    ''' each merged with its existing entries.
    ''' </summary>
    Private Function Pam() As Boolean
        Dim lt As List(Of BikoMasterItem) = _
            GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder, "Master\PLTitle.xml"), _
                GetType(List(Of BikoMasterItem)))
        Dim lb As List(Of BikoMasterItem) = _
            GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder, "Master\PamphletBiko.xml"), _
                GetType(List(Of BikoMasterItem)))
        If lt Is Nothing Then
            lt = New List(Of BikoMasterItem)
        End If
        If lb Is Nothing Then
            lb = New List(Of BikoMasterItem)
        End If
        Using ole As New NOleDb("provider=microsoft.jet.oledb.4.0;data source=" & _
                                 Path.Combine(NDFolder, "Pamphlet.mdb"))
            Dim dt As System.Data.DataTable = _
                ole.GetDataTable("SELECT * FROM TITLE WHERE MUKO_FLG = 0 ORDER BY SORT_NO")
            LblStatus.Text = "タイトルマスタ情報をコンバート中です"
            If dt IsNot Nothing Then
                For Each r As DataRow In dt.Rows
                    ' Here the TITLE column supplies the name, and only the name is compared.
                    Dim e As BikoMasterItem = lt.Where( _
                              Function(a) _
                                  a.Meisyo = NGetSqlObject.SetString(r("TITLE"))).FirstOrDefault
                    If e Is Nothing Then
                        Dim w As New BikoMasterItem
                        w.Meisyo = NGetSqlObject.SetString(r("TITLE"))
                        lt.Add(w)
                    End If
                Next
            End If
            ' As in Letter, only a non-empty list is saved.
            If lt.Count > 0 Then
                If Not GlobalRegistry.NXmlClass.SaveXmlClass( _
                    NFil.GetFullPath(gr.GetBaseFolder, "Master\PLTitle.xml"), lt, GetType(List(Of BikoMasterItem)), False) Then
                    Log.WriteLine("（パンフレット）タイトルマスタをコンバートできません")
                    ErrFlg = True
                End If
            End If

            LblStatus.Text = "テキストマスタ情報をコンバート中です"
            dt = ole.GetDataTable("SELECT * FROM COMMENT WHERE MUKO_FLG = 0 ORDER BY SORT_NO")
            If dt IsNot Nothing Then
                For Each r As DataRow In dt.Rows
                    ' Matched by MEISYO only, so existing texts are never replaced by the database
                    ' COMMENT.
                    Dim e As BikoMasterItem = lb.Where( _
                          Function(a) _
                              a.Meisyo = NGetSqlObject.SetString(r("MEISYO"))).FirstOrDefault
                    If e Is Nothing Then
                        Dim w As New BikoMasterItem
                        w.Meisyo = NGetSqlObject.SetString(r("MEISYO"))
                        w.Biko = NGetSqlObject.SetString(r("COMMENT"))
                        lb.Add(w)
                    End If
                Next
            End If
            ' The title and text saves are independent; a failure in one still lets the other run,
            ' and both set ErrFlg.
            If lb.Count > 0 Then
                If Not GlobalRegistry.NXmlClass.SaveXmlClass( _
                    NFil.GetFullPath(gr.GetBaseFolder, "Master\PamphletBiko.xml"), lb, GetType(List(Of BikoMasterItem)), False) Then
                    Log.WriteLine("（パンフレット）テキストマスタをコンバートできません")
                    ErrFlg = True
                End If
            End If
            ole.CloseConnection()
        End Using
        Return True
    End Function


End Class
