Option Strict On
Imports System.Xml
Imports System.Xml.Serialization

''' <summary>
''' 画像管理情報サブ項目（包含）
''' </summary>
Public Class ImageInfomation

    ''' <summary>
    ''' ID項目（Primary) PID+EXEID+BUNRUI+日付
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public ID As String = ""

    ''' <summary>
    ''' 関連日付（日付キーフォーマット）
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public ImageDate As Date

    ''' <summary>
    '''イメージタイブ（出力タイプ）
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public ExeID As ExeIDEnum

    ''' <summary>
    '''分類
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public ImageType As ImageTypeEnum

    ''' <summary>
    ''' 分類
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public PDFType As PDFTypeEnum

    ''' <summary>
    ''' 取込元ビデオファイル
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public SourceFile As String = ""

    ''' <summary>
    '''取り込み元連結動画WDLファイル（TW3D）
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public TW3DSourceDir As String = ""

    ''' <summary>
    ''' 連結動画同一性確認SERIESUID
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public SeriesUID As String = ""

    ''' <summary>
    ''' 連結動画同一性確認STUDYUID
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public StudyUID As String = ""

    ''' <summary>
    ''' 自費 1 その他自費 2
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public StlKbn As Integer = 0

    ''' <summary>
    ''' 可視属性(起動)
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public Visible As Boolean = True

    ''' <summary>
    ''' 情報項目
    ''' </summary>
    ''' <remarks>　0至急フラグ、9スキーマフラグ、10ユーザーコメント、11カスタムソートキー1、12カスタムソートキー2</remarks>
    <XmlElement>
    Public D(90) As String

    ''' <summary>
    ''' 設定情報
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public SetInfomation(30) As String

    ''' <summary>
    ''' 備考
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public Biko As String = ""

    ''' <summary>
    ''' 付箋
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public Fusen As List(Of String)

    ''' <summary>
    '''サムネイル幅
    ''' </summary>
    ''' <remarks></remarks>
    <XmlAttribute>
    Public ThumWidth As Integer = 0

    ''' <summary>
    '''サムネイル高さ
    ''' </summary>
    ''' <remarks></remarks>
    <XmlAttribute>
    Public ThumHeight As Integer = 0

    ''' <summary>
    ''' 画面回転角度
    ''' </summary>
    ''' <remarks></remarks>
    <XmlAttribute>
    Public RotateAngle As Integer = 0

    ''' <summary>
    ''' スキーマフラグ着色充電
    ''' </summary>
    ''' <remarks></remarks>
    <XmlAttribute>
    Public SchemaFlg As Integer = 0

    ''' <summary>
    ''' ソートキー
    ''' </summary>
    ''' <remarks></remarks>
    <XmlIgnore>
    Public SortKey As String = ""

    ''' <summary>
    ''' ソートキー2
    ''' </summary>
    ''' <remarks></remarks>
    <XmlIgnore>
    Public SortKey2 As String = ""

    ''' <summary>
    ''' 標準動画フラグ（true=処置展開可, false=保存のみ)
    ''' </summary>
    ''' <remarks></remarks>
    <XmlAttribute>
    Public StdVideo As Boolean = False

    ''' <summary>
    ''' 患者コード
    ''' </summary>
    ''' <remarks></remarks>
    <XmlAttribute>
    Public KNo As String = ""

    ''' <summary>
    ''' プリントXMLファイルネーム
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public PrintXMLFile As String = ""

    ''' <summary>
    ''' プリントXMLテンプレートの相対パス名
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public RelativeXMLFileName As String = ""

    ''' <summary>
    ''' XML管理ファイル名（相対パス）
    ''' </summary>
    ''' <remarks></remarks>
    <XmlIgnore>
    Public XmlFile As String = ""

    ''' <summary>
    ''' A public parameterless constructor is required by XmlSerializer.
    ''' </summary>
    Public Sub New()
        Dim i As Integer
        ' VB array bounds are inclusive, so D has 91 slots and this loop fills every one with "0".
        ' After construction no D entry is Nothing, and callers can compare or parse any index
        ' without a null check.
        For i = 0 To 90
            D(i) = "0"
        Next
        ' Only SetInfomation 0 to 20 are set to "". Entries 21 to 30 stay Nothing, so code reading
        ' those indexes must handle Nothing rather than assume an empty string.
        For i = 0 To 20
            SetInfomation(i) = ""
        Next
    End Sub

End Class
