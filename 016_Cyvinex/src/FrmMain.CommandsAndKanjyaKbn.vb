' Drives a form that converts data from Access databases in a folder read at startup, one button
' per kind of data, plus buttons to prepare, to check patient records and to convert everything at
' once. Each convert button first runs Check, then the conversion routine, then Finish, so all
' conversions share the Log writer, the ErrFlg error flag, the status label and the progress bar.
' Buttons whose data cannot be limited to one patient refuse to run while KanjyaCode is above
' zero. The picture and all-in-one conversions also need CheckPrepare to pass, and the Prepare
' button writes a registry flag once preparation succeeds.
Imports Cyvinex.GlobalRegistry
Imports System.Data.Odbc

Imports Cyvinex.Entity
Imports System.IO

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The log is closed and disposed before the base-folder test, so the log is already released
    ''' even when the process is ended below.
    ''' </summary>
    Private Sub FrmMain_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Log IsNot Nothing Then
            Log.Close()
            Log.Dispose()
        End If

        ' If the base folder comes back empty, the message says the data folder could not be
        ' reached, and Environment.Exit(0) ends the process at once with exit code 0 instead of
        ' letting the close finish normally.
        If gr.GetBaseFolder = "" Then
            MessageBox.Show("データフォルダにアクセス出来ませんでした")
            Environment.Exit(0)
        End If
    End Sub

    ''' <summary>
    ''' The LEADTOOLS codec object is created once here and kept in codec, with the TIFF option to
    ''' ignore the stored view perspective when loading.
    ''' </summary>
    Private Sub FrmMain_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        codec = New Leadtools.Codecs.RasterCodecs
        codec.Options.Tiff.Load.IgnoreViewPerspective = True

        LblStatus.Text = ""

        ' OpenSubKey returns Nothing when the key is absent, so tNDF is then left as designed; if
        ' the key exists but has no Folder value, the default "" is shown.
        Using rk As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Cyvinex\NDF")
            If rk IsNot Nothing Then
                tNDF.Text = rk.GetValue("Folder", "")
                rk.Close()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' The PICTURE_PREPARE DWord is set to 1 only when Prepare returns True, and CreateSubKey makes
    ''' the key under HKLM if it does not exist yet.
    ''' </summary>
    Private Sub CmdPrepare_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdPrepare.Click
        If Prepare() Then
            'レジストリへ書き込む
            Using rk As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\Cyvinex\DE\Convert")
                If rk IsNot Nothing Then
                    rk.SetValue("PICTURE_PREPARE", 1, Microsoft.Win32.RegistryValueKind.DWord)
                    rk.Close()
                End If
            End Using
        End If
        ' This completion message is shown whether or not Prepare succeeded.
        MessageBox.Show("事前準備が終了しました")
    End Sub

    ''' <summary>
    ''' Plaque, Pocket and Quotation have no KanjyaCode guard, so they also run while a single
    ''' patient is chosen.
    ''' </summary>
    Private Sub CmdPlaque_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdPlaque.Click
        If Not Check(False) Then Return

        Plaque()

        Finish(False)
    End Sub

    Private Sub CmdPocket_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdPocket.Click
        If Not Check(False) Then Return

        Pocket()

        Finish(False)
    End Sub

    Private Sub CmdQuotation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdQuotation.Click
        If Not Check(False) Then Return

        Quotation()

        Finish(False)
        ' The message tells the user that external tax calculation is in effect and that the
        ' masters must be checked; it is shown after Finish, even if errors were logged.
        MessageBox.Show("達人プラスVersion6は、外税計算になっていますので、" + Environment.NewLine + _
                        "必ずマスタを確認して下さい")
    End Sub

    ''' <summary>
    ''' A KanjyaCode above zero means a single patient is chosen; this data cannot be converted per
    ''' patient, so the handler stops before Check runs.
    ''' </summary>
    Private Sub CmdKoku_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdKoku.Click
        If KanjyaCode > 0 Then
            MessageBox.Show("口腔内情報は患者指定コンバートを行えません")
            Return
        End If

        If Not Check(False) Then Return

        Koku()

        Finish(False)
    End Sub

    Private Sub CmdRisk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdRisk.Click
        If KanjyaCode > 0 Then
            MessageBox.Show("リスク管理は患者指定コンバートを行えません")
            Return
        End If

        If Not Check(False) Then Return

        RC()

        Finish(False)
    End Sub

    Private Sub CmdEuro_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdEuro.Click
        If KanjyaCode > 0 Then
            MessageBox.Show("ユーロプラスは患者指定コンバートを行えません")
            Return
        End If

        If Not Check(False) Then Return

        Euro()

        Finish(False)
    End Sub

    Private Sub CmdHanyo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdHanyo.Click
        If KanjyaCode > 0 Then
            MessageBox.Show("汎用入力は患者指定コンバートを行えません")
            Return
        End If

        If Not Check(False) Then Return

        Hanyo()

        Finish(False)
    End Sub

    Private Sub CmdYakujyo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdYakujyo.Click
        If KanjyaCode > 0 Then
            MessageBox.Show("薬剤情報は患者指定コンバートを行えません")
            Return
        End If

        If Not Check(False) Then Return

        Medi()

        Finish(False)
    End Sub

    Private Sub CmdPam_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdPam.Click
        If KanjyaCode > 0 Then
            MessageBox.Show("パンフレットは患者指定コンバートを行えません")
            Return
        End If

        If Not Check(False) Then Return

        Pam()

        Finish(False)
    End Sub

    Private Sub CmdLetter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdLetter.Click
        If KanjyaCode > 0 Then
            MessageBox.Show("はがきは患者指定コンバートを行えません")
            Return
        End If

        If Not Check(False) Then Return

        Letter()

        Finish(False)
    End Sub

    ''' <summary>
    ''' CheckPrepare is tested before Check, so an unprepared state stops the picture conversion
    ''' before any Check work begins.
    ''' </summary>
    Private Sub CmdPicture_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdPicture.Click
        If Not CheckPrepare() Then Return

        If Not Check(False) Then Return

        Picture()

        Finish(False)
    End Sub

    Private Sub CmdKanjyaKbn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdKanjyaKbn.Click
        If KanjyaCode > 0 Then
            MessageBox.Show("患者区分は患者指定コンバートを行えません")
            Return
        End If

        If Not Check(False) Then Return

        KKbn()

        Finish(False)
    End Sub

    ''' <summary>
    ''' Combines every guard of the single buttons: it refuses per-patient mode, needs CheckPrepare
    ''' like the picture button, and wraps the whole batch in one Check and one Finish.
    ''' </summary>
    Private Sub CmdAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdAll.Click
        If KanjyaCode > 0 Then
            MessageBox.Show("一括コンバートは患者指定コンバートを行えません")
            Return
        End If

        If Not CheckPrepare() Then Return

        If Not Check(False) Then Return

        ' The routines run in this fixed sequence, with patient categories first and pictures
        ' last; their return values are not examined, so a failure in one does not stop the rest.
        KKbn()
        Plaque()
        Pocket()
        Koku()
        Quotation()
        RC()
        Euro()
        Hanyo()
        Medi()
        Pam()
        Letter()
        Picture()

        Finish(False)
        MessageBox.Show("達人プラスVersion6は、外税計算になっていますので、" + Environment.NewLine + _
                        "必ずマスタを確認して下さい")

    End Sub

    ''' <summary>
    ''' Validation only: it reads the active KANJYA rows and logs problems, and uses Check(True) and
    ''' Finish(True) in place of the False used by the convert buttons.
    ''' </summary>
    Private Sub CmdKanjyaCheck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdKanjyaCheck.Click
        If Not Check(True) Then Return

        Using oc As New NOleDb("provider=microsoft.jet.oledb.4.0;data source=" + Path.Combine(NDFolder, "Kanjya.mdb"))
            ' When the database cannot be opened, the problem is logged and flagged, but the query
            ' is still attempted; a Nothing table simply skips the loop.
            If oc.Status = False Then
                Log.WriteLine("患者データ(Kanjya.mdb)を開けませんでした")
                ErrFlg = True
            End If
            LblStatus.Text = "患者データをコンバート中です"

            Dim dt As DataTable = oc.GetDataTable("SELECT * FROM KANJYA WHERE MUKO_FLG = 0 ")
            If dt IsNot Nothing Then
                Dim dr As DataRow

                For Each dr In dt.Rows
                    ' Skips the row whose KANJYA_CODE is 1 and whose KARUTE_NO is "SAMPLE"; both
                    ' conditions must hold.
                    If (NGetSqlObject.SetInteger(dr("KANJYA_CODE")) = 1) And _
                         (NGetSqlObject.SetString(dr("KARUTE_NO")) = "SAMPLE") Then
                        Continue For
                    End If

                    ' Rows with neither a chart number nor a name are treated as empty and skipped
                    ' silently.
                    If (NGetSqlObject.SetString(dr("KARUTE_NO")) = "") And _
                        (NGetSqlObject.SetString(dr("KANJYA_MEI")) = "") Then
                        Continue For
                    End If

                    ' An empty chart number, or one IsNumeric rejects such as "A12", is logged
                    ' with the patient name and sets ErrFlg; the loop continues so every bad row
                    ' is reported.
                    If (NGetSqlObject.SetString(dr("KARUTE_NO")) = "") Then
                        Log.WriteLine(NGetSqlObject.SetString(dr("KANJYA_MEI")) & "は、カルテ番号が入力されていません")
                        ErrFlg = True
                    ElseIf Not IsNumeric(NGetSqlObject.SetString(dr("KARUTE_NO"))) Then
                        Log.WriteLine(NGetSqlObject.SetString(dr("KANJYA_MEI")) & "(カルテ番号：" & NGetSqlObject.SetString(dr("KARUTE_NO")) & ")は、カルテ番号がコンバートできる形式ではありません")
                        ErrFlg = True
                    End If
                Next
            End If

            oc.CloseConnection()
        End Using

        Finish(True)
    End Sub

    ''' <summary>
    ''' Merges the category master into KanjyaKbn.xml by name, builds an id-to-name map from it,
    ''' then adds each TR row's category name to the matching patient. It returns True however the
    ''' steps turn out.
    ''' </summary>
    Private Function KKbn() As Boolean
        Dim bRtnValue As Boolean = False

        ' A missing or unreadable XML gives Nothing, which is replaced by an empty list so every
        ' master name counts as new.
        Dim l As List(Of BikoMasterItem) = NXmlClass.LoadXmlClass(Path.Combine(gr.GetBaseFolder, "Master\KanjyaKbn.xml"), GetType(List(Of BikoMasterItem)))
        If l Is Nothing Then l = New List(Of BikoMasterItem)

        Dim code As New Dictionary(Of Integer, String)

        Using oc As New NOleDb("provider=microsoft.jet.oledb.4.0;data source=" & Path.Combine(NDFolder, "KanjyaKbn.mdb"))
            LblStatus.Text = "患者区分データをコンバート中です"

            Dim dt As DataTable = oc.GetDataTable("SELECT * FROM MASTER WHERE MUKO_FLG = 0 ORDER BY SORT_NO ")
            If dt IsNot Nothing Then
                For Each dr As DataRow In dt.Rows
                    ' Matching is by Meisyo only, so a name already in the XML is not added twice
                    ' and existing entries are never removed.
                    Dim rec = From n In l Where n.Meisyo = NGetSqlObject.SetString(dr("MEISYO"))
                    If rec.FirstOrDefault Is Nothing Then
                        Dim x As New BikoMasterItem
                        x.Meisyo = NGetSqlObject.SetString(dr("MEISYO"))
                        l.Add(x)
                        bRtnValue = True
                    End If

                    ' Dictionary.Add throws ArgumentException if two active master rows share a
                    ' KANJYA_KBN_ID.
                    code.Add(NGetSqlObject.SetInteger(dr("KANJYA_KBN_ID")), NGetSqlObject.SetString(dr("MEISYO")))
                Next

                ' The XML is rewritten only when at least one new name was appended; a failed save
                ' is logged and flagged, but the patient assignment below still runs.
                If bRtnValue Then
                    If NXmlClass.SaveXmlClass(Path.Combine(gr.GetBaseFolder, "Master\KanjyaKbn.xml"), _
                                              l, GetType(List(Of BikoMasterItem)), False) = False Then

                        Log.WriteLine("患者区分マスタを保存できませんでした")
                        ErrFlg = True
                    End If
                End If
            End If

            dt = oc.GetDataTable("SELECT * FROM TR WHERE MUKO_FLG = 0")
            If dt IsNot Nothing Then
                ' The maximum is one more than the row count, and rows skipped below do not
                ' advance the bar.
                PB.Maximum = dt.Rows.Count + 1
                PB.Value = 0

                For Each dr As DataRow In dt.Rows
                    Dim sKanjyaNo As String = GetKanjya(NGetSqlObject.SetInteger(dr("KANJYA_NO")))

                    ' GetKanjya turns the source KANJYA_NO into a patient number; an empty result
                    ' means no match, and the row is skipped.
                    If sKanjyaNo = "" Then
                        Continue For
                    End If

                    Dim k As KanjyaItem = gr.GetKanjya(sKanjyaNo, True)

                    If k.KanjyaKbn Is Nothing Then k.KanjyaKbn = New List(Of String)

                    ' Ids absent from the map, such as those of master rows with MUKO_FLG not 0,
                    ' are ignored.
                    If code.ContainsKey(NGetSqlObject.SetInteger(dr("KANJYA_KBN_ID"))) Then
                        Dim x = code(NGetSqlObject.SetInteger(dr("KANJYA_KBN_ID")))

                        Dim rec = From n In k.KanjyaKbn Where n = x
                        ' A patient already holding the name is left untouched; only a real
                        ' addition calls SetKanjya. For example, two TR rows with id 3 for one
                        ' patient add the name once and save once.
                        If rec.FirstOrDefault Is Nothing Then
                            k.KanjyaKbn.Add(x)
                            gr.SetKanjya(k)
                        End If
                    End If

                    PB.Value += 1
                Next
            End If

            oc.CloseConnection()
        End Using

        Return True
    End Function
End Class
