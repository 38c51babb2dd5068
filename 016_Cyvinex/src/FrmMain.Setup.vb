' Main-form setup code that registers the imaging library license from a file next to the
' executable and lets the user choose a data folder and look up a patient by chart number. The
' folder button only fills the path box. The patient button checks that the folder exists and
' holds IIN.mdb, and only then stores the folder in NDFolder. It then queries Kanjya.mdb for an
' active record, fills the name box and code, and records the patient in the shared KLst and
' KanjyaList fields.
Option Strict Off
Imports System.IO
Imports BaseSetting
Imports Leadtools
Imports Leadtools.Codecs

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    Private EndFlg As Boolean = False

    ''' <summary>
    ''' 達人フォルダ
    ''' </summary>
    ''' <remarks></remarks>
    Private NDFolder As String = ""

    ''' <summary>
    ''' 患者リスト
    ''' </summary>
    ''' <remarks></remarks>
    Private KLst As New List(Of KanjyaItem)

    Private gr As New GlobalRegistry(True, True, False)
    Private BS As BaseSettingInfo = gr.BS
    Private ErrFlg As Boolean = False

    ''' <summary>
    ''' 石膏（歯種）
    ''' </summary>
    ''' <remarks></remarks>
    Private Ishi As New Dictionary(Of Integer, String)

    '歯外製処置
    Private Eiseishi As New Dictionary(Of Integer, String)
    ''' <summary>
    ''' DB用患者リスト
    ''' </summary>
    ''' <remarks></remarks>
    Private KanjyaList As New Dictionary(Of Integer, String)


    ''' <summary>
    ''' 付箋リスト
    ''' </summary>
    ''' <remarks></remarks>
    Private FusenLst As New Dictionary(Of Integer, String)

    Private TotalErrorCount As Integer = 0


    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        Dim D As String = IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
        ' The license file is resolved from the running assembly's directory, so lead.lic must sit
        ' beside the program.
        Leadtools.RasterSupport.SetLicense(IO.Path.Combine(D, "lead.lic"), "YOUR_LEADTOOLS_DEVELOPER_KEY")

    End Sub

    ''' <summary>
    ''' 達人フォルダ選択
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CmdFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdFolder.Click
        If FD.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' Choosing a folder only fills the text box; NDFolder changes later, and only after
            ' the patient lookup validates the folder.
            tNDF.Text = FD.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' 患者選択
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CmdKanjya_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdKanjya.Click
        ' An empty chart number ends the lookup before any folder check or database access.
        If tKarute.Text = "" Then
            MessageBox.Show("指定する患者のカルテ番号を入力してください。")
            Exit Sub
        End If

        ' A missing folder and a folder without IIN.mdb show the same message and leave NDFolder
        ' as it was.
        If NFol.FolderExt(tNDF.Text) = True Then
            If NFil.FileExt(tNDF.Text, "IIN.mdb") = True Then
                NDFolder = tNDF.Text
            Else
                MessageBox.Show("達人プラスデータフォルダではありません")
                Exit Sub
            End If
        Else
            MessageBox.Show("達人プラスデータフォルダではありません")
            Exit Sub
        End If


        ' Clearing first keeps the KanjyaList.Add below from meeting a duplicate key, whereas KLst
        ' keeps its entries from earlier lookups.
        KanjyaList.Clear()

        Using N As New NOleDb("provider=microsoft.jet.oledb.4.0;data source=" & IO.Path.Combine(NDFolder, "Kanjya.mdb"))
            ' Quotes in the chart number are doubled so the value stays inside the SQL literal,
            ' and only rows with MUKO_FLG = 0 qualify.
            Dim DT As DataTable = N.GetDataTable("SELECT * FROM KANJYA WHERE MUKO_FLG = 0 AND KARUTE_NO = '" & tKarute.Text.Replace("'", "''") & "'")
            If DT IsNot Nothing AndAlso DT.Rows.Count > 0 Then
                ' Only the first matching row is used; with no match, the name box and code keep
                ' their previous values.
                With DT.Rows(0)
                    '患者氏名
                    tName.Text = NGetSqlObject.SetString(.Item("KANJYA_MEI"))
                    '患者コード
                    KanjyaCode = NGetSqlObject.SetInteger(.Item("KANJYA_CODE"))
                    ' The list item is fetched through gr by the same chart number, while the
                    ' dictionary key comes from this row's KANJYA_CODE.
                    Dim KItem As KanjyaItem = gr.GetKanjya(tKarute.Text, True)
                    KLst.Add(KItem)
                    'DB用患者リストへ追加
                    KanjyaList.Add(NGetSqlObject.SetInteger(.Item("KANJYA_CODE")), KItem.KaruteNo)
                End With

            End If
            N.CloseConnection()
        End Using

    End Sub

End Class
