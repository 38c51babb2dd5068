' Describes one stored image or video and is saved as an XML sidecar through XmlSerializer.
' XmlElement fields become child elements, while ThumWidth, ThumHeight, StdVideo and KNo become
' attributes. SortKey, SortKey2 and XmlFile are XmlIgnore fields, so they live only in memory. The
' constructor pre-fills the report array with "0" and part of the set array with empty strings.
' FrmMain loads one record per .xml sidecar and rewrites SourceFile and ExeID after converting the
' video.
Imports System.Xml.Serialization

''' <summary>
''' 画像情報
''' </summary>
''' <remarks></remarks>
Public Class ImageInfomation

    ''' <summary>画像ID</summary>
    <XmlElement()> _
    Public ID As String = ""
    ''' <summary>画像日付</summary>
    <XmlElement()> _
    Public ImageDate As Date
    ''' <summary>実行ID</summary>
    <XmlElement()> _
    Public ExeID As ExeIDEnum
    ''' <summary>画像種別</summary>
    <XmlElement()> _
    Public ImageType As ImageTypeEnum
    ''' <summary>PDFの場合の種類</summary>
    <XmlElement()> _
    Public PDFType As PDFTypeEnum

    ''' <summary>ソースファイル</summary>
    <XmlElement()> _
    Public SourceFile As String = ""
    ''' <summary>TW3Dのソースディレクトリ</summary>
    <XmlElement()> _
    Public TW3DSourceDir As String = ""
    ''' <summary>シリーズUID</summary>
    <XmlElement()> _
    Public SeriesUID As String = ""
    ''' <summary>スタディUID</summary>
    <XmlElement()> _
    Public StudyUID As String = ""
    ''' <summary>削除区分</summary>
    <XmlElement()> _
    Public StlKbn As Integer = 0
    ''' <summary>可視情報</summary>
    <XmlElement()> _
    Public Visible As Boolean = True
    ''' <summary>レポート・参考情報</summary>
    <XmlElement()> _
    Public D(90) As String
    ''' <summary>セット用情報</summary>
    <XmlElement()> _
    Public SetInfomation(30) As String
    ''' <summary>備考</summary>
    <XmlElement()> _
    Public Biko As String = ""
    ''' <summary>付箋情報</summary>
    <XmlElement()> _
    Public Fusen As List(Of String)

    ''' <summary>サムネイルの横</summary>
    <XmlAttribute()> _
    Public ThumWidth As Integer = 0
    ''' <summary>サムネイルの縦</summary>
    <XmlAttribute()> _
    Public ThumHeight As Integer = 0

    ''' <summary>ソートキー1</summary>
    <XmlIgnore()> _
    Public SortKey As String = ""
    ''' <summary>ソートキー2</summary>
    <XmlIgnore()> _
    Public SortKey2 As String = ""
    ''' <summary>基準ビデオか否か</summary>
    <XmlAttribute()> _
    Public StdVideo As Boolean = False

    ''' <summary>カルテ番号</summary>
    <XmlAttribute()> _
    Public KNo As String = ""
    ''' <summary>プリントXMLファイル</summary>
    <XmlElement()> _
    Public PrintXMLFile As String = ""
    ''' <summary>関連するXMLファイル</summary>
    <XmlElement()> _
    Public RelativeXMLFileName As String = ""
    ''' <summary>XMLファイル名</summary>
    <XmlIgnore()> _
    Public XmlFile As String = ""


    ''' <summary>
    ''' デフォルトコンストラクタ　レポート、参考情報を初期化します。
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        'レポート、参考情報は次の数で初期化します。
        '数を変えた時はすでにこの文字列を使用しているものに影響がないように
        '情報を変えないように注意してください。
        For I As Integer = 0 To 90
            ' D(90) has 91 slots, because VB array bounds are inclusive, and each starts as "0",
            ' so indexes 0 to 90 are always present in a new record.
            D(I) = "0"
        Next

        'セット用情報は次の数で初期化します。
        For I As Integer = 0 To 20
            ' SetInfomation(30) has 31 slots, but only 0 to 20 are set to ""; slots 21 to 30 stay
            ' Nothing until something assigns them.
            SetInfomation(I) = ""
        Next


    End Sub


End Class
