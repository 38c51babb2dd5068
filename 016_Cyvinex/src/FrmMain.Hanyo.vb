' Converts the general-purpose input records in OptionalData.mdb into three XML master files:
' categories, items and data values. Categories are processed first and build a map from each old
' BID to a category name. Items use that map to drop rows whose category was not converted, and
' build a second map from each KID to an item name. Data rows then need both maps, plus GetKanjya
' for the chart number, so the three steps must run in this order. Existing XML content is loaded
' and merged, so a rerun adds only new entries; save failures are logged and set ErrFlg.
Option Strict Off
Imports System.IO
Imports Leadtools
Imports Leadtools.Codecs

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form



    Private Function Hanyo() As Boolean
        Dim BunruiFlg As Boolean = False
        Dim List As List(Of HanyoBunrui) = CType(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), _
            "Master\HanyoBunrui.xml"), GetType(List(Of HanyoBunrui))), Global.System.Collections.Generic.List(Of HanyoBunrui))
        Dim DicBunrui As New Dictionary(Of Integer, String)

        Dim List2 As List(Of HanyoKomoku) = CType(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), _
                   "Master\HanyoKomoku.xml"), GetType(List(Of HanyoKomoku))), Global.System.Collections.Generic.List(Of HanyoKomoku))
        Dim DicKomoku As New Dictionary(Of Integer, String)

        If List Is Nothing Then List = New List(Of HanyoBunrui)
        If List2 Is Nothing Then List2 = New List(Of HanyoKomoku)

        Dim ListData As List(Of HanyoData) = CType(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), _
            "Master\HanyoData.xml"), GetType(List(Of HanyoData))), Global.System.Collections.Generic.List(Of HanyoData))
        If ListData Is Nothing Then ListData = New List(Of HanyoData)


        Using DB As New NOleDb("provider=microsoft.jet.oledb.4.0;data source=" & System.IO.Path.Combine(NDFolder, "OptionalData.mdb"))
            Dim dt As DataTable = DB.GetDataTable("SELECT * FROM BUNRUI WHERE MUKO_FLG = 0 ORDER BY SORT_NO")

            LblStatus.Text = "分類マスタ情報をコンバート中です"

            If dt IsNot Nothing Then
                For Each dr As DataRow In dt.Rows
                    ' Categories are matched by name only, so a category already in the XML is
                    ' reused rather than duplicated, and its old BID is still mapped.
                    Dim item As HanyoBunrui = List.Where(Function(n) n.Meisyo = CType(dr("BMEISYO"), String)).FirstOrDefault()

                    If item Is Nothing Then
                        Dim addBunrui As New HanyoBunrui
                        addBunrui.Meisyo = CType(dr("BMEISYO"), String)
                        ' With Option Strict Off this Object comparison is late-bound; any
                        ' DATE_FLG other than 1 leaves DateFlg at its default.
                        If dr("DATE_FLG") = 1 Then addBunrui.DateFlg = True
                        addBunrui.ValueFlg = True
                        List.Add(addBunrui)
                        ' Dictionary.Add throws if the same BID appears twice.
                        DicBunrui.Add(NGetSqlObject.SetInteger(dr("BID")), addBunrui.Meisyo)
                        BunruiFlg = True
                    Else
                        DicBunrui.Add(NGetSqlObject.SetInteger(dr("BID")), item.Meisyo)
                    End If
                Next
            End If

            ' The category file is rewritten only when at least one category was added.
            If BunruiFlg = True Then
                If Not GlobalRegistry.NXmlClass.SaveXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), _
                                                      "Master\HanyoBunrui.xml"), List, GetType(List(Of HanyoBunrui)), False) Then

                    Log.WriteLine("（汎用入力）分類マスタをコンバートできません")
                    ErrFlg = True

                End If

            End If


            ' The flag is reused to track whether any item is added.
            BunruiFlg = False
            dt = DB.GetDataTable("SELECT * FROM KOMOKU WHERE MUKO_FLG = 0 ORDER BY SORT_NO")
            If dt IsNot Nothing Then
                For Each dr As DataRow In dt.Rows
                    ' Items whose BID is not in the category map are skipped, since their category
                    ' did not appear in the active category rows.
                    If Not DicBunrui.ContainsKey(CType(dr("BID"), Integer)) Then Continue For
                    ' An item is identified by its name together with its category name, so the
                    ' same item name under two categories stays as two entries.
                    Dim item As HanyoKomoku = List2.Where(Function(n) n.KomokuMeisyo = CType(dr("KMEISYO"), String) AndAlso _
                                                           n.BunruiMeisyo = DicBunrui(CType(dr("BID"), Integer))).FirstOrDefault()

                    If item Is Nothing Then
                        Dim addKomoku As New HanyoKomoku
                        addKomoku.KomokuMeisyo = CType(dr("KMEISYO"), String)
                        addKomoku.BunruiMeisyo = DicBunrui(CType(dr("BID"), Integer))
                        List2.Add(addKomoku)
                        DicKomoku.Add(NGetSqlObject.SetInteger(dr("KID")), addKomoku.KomokuMeisyo)
                        BunruiFlg = True
                    Else
                        DicKomoku.Add(NGetSqlObject.SetInteger(dr("KID")), item.KomokuMeisyo)
                    End If
                Next
            End If

            If BunruiFlg = True Then
                If Not GlobalRegistry.NXmlClass.SaveXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), _
                                                      "Master\HanyoKomoku.xml"), List2, GetType(List(Of HanyoKomoku)), False) Then

                    Log.WriteLine("（汎用入力）項目マスタをコンバートできません")
                    ErrFlg = True

                End If

            End If

            dt = DB.GetDataTable("SELECT * FROM DATA WHERE MUKO_FLG = 0 ORDER BY ID")

            LblStatus.Text = "汎用情報をコンバート中です"

            Me.Refresh()

            If dt IsNot Nothing Then

                ' The bar advances only for rows that are not skipped by Continue For, so it can
                ' stop short of Maximum.
                PB.Maximum = dt.Rows.Count + 1
                PB.Value = 0

                For Each dr As DataRow In dt.Rows

                    ' Old rows are matched by OldID, so a row converted on an earlier run is not
                    ' added again.
                    Dim item As HanyoData = ListData.Where(Function(n) n.OldID = NGetSqlObject.SetInteger(dr("ID"))).FirstOrDefault
                    If item Is Nothing Then


                        Dim addData As New HanyoData
                        addData.KaruteNo = GetKanjya(NGetSqlObject.SetInteger(dr("KANJYA_NO")))
                        ' Rows whose patient number does not resolve to a chart number are
                        ' dropped.
                        If addData.KaruteNo = "" Then Continue For

                        ' A BID or KID missing from the maps raises KeyNotFoundException, which
                        ' skips that row.
                        Try
                            addData.BunruiMeisyo = DicBunrui(NGetSqlObject.SetInteger(dr("BID")))
                            addData.KomokuMeisyo = DicKomoku(NGetSqlObject.SetInteger(dr("KID")))
                        Catch ex As Exception
                            Continue For
                        End Try

                        addData.Value = NGetSqlObject.SetDouble(dr("KVALUE"))
                        addData.Biko = NGetSqlObject.SetString(dr("BIKO"))
                        addData.OldID = NGetSqlObject.SetInteger(dr("ID"))
                        addData.Seteibi = NGetSqlObject.SetDate(dr("SHINRYOBI"))
                        ListData.Add(addData)

                    End If
                    PB.Value += 1

                Next

            End If


            ' Unlike the two master files, the data file is saved even when no rows were added.
            If Not GlobalRegistry.NXmlClass.SaveXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), _
                                                  "Master\HanyoData.xml"), ListData, GetType(List(Of HanyoData)), False) Then

                Log.WriteLine("（汎用入力）データをコンバートできません")
                ErrFlg = True

            End If


            DB.CloseConnection()

        End Using

        ' The result is True even after a save failure; callers must check ErrFlg.
        Return True

    End Function

End Class
