Option Strict Off
Imports System
Imports System.Collections.Generic
Imports System.Xml.Schema
Imports System.Xml
Imports System.Xml.Serialization

#Region "診療項目（CHART)"
''' <summary>
''' チャート項目のデータ
''' </summary>
Public Class CKItem
    ''' <summary>
    ''' Pocket項目の処方
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public PSubItem As New List(Of CKSubItem)
    ''' <summary>
    '''Chart項目の処方 
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public CSubItem As New List(Of CKSubItem)
    ''' <summary>
    ''' 国試相当 
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public KokuSubItem As New List(Of CKSubItem)
    ''' <summary>
    '''Pocket発行日付 
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public PocketDate As Date

    ''' <summary>
    '''Plauqe発行日付 
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public PlaqueDate As Date

    ''' <summary>
    ''' 国試相当日付 
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public KokujyohoDate As Date

    ''' <summary>
    ''' Recall重要度 
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public RCDate As Date

    ''' <summary>
    ''' 添付PICTURE 1
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public Picture1 As String

    ''' <summary>
    ''' 添付PICTURE 2
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public Picture2 As String

    ''' <summary>
    '''Pocket備考 
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public Property PBiko() As String = ""
    ''' <summary>
    '''Chart備考
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public Property CBiko() As String = ""

    ''' <summary>
    '''　国試相当備考項目 
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public Property KBiko() As String = ""

    ''' <summary>
    ''' 記載日付
    ''' </summary>
    <XmlAttribute>
    Public Sakuseibi As Date

    ''' <summary>
    ''' 患者コード
    ''' </summary>
    <XmlAttribute>
    Public KNo As String = ""

    ''' <summary>
    ''' Markh付記用ファイル更新指示情報
    ''' </summary>
    <XmlIgnore>
    Public Filename As String = ""

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()

    End Sub

End Class

''' <summary>
''' 診療内容詳細クラス
''' </summary>
Public Class CKSubItem
    ''' <summary>
    ''' 表示名称
    ''' </summary>
    ''' <remarks></remarks>
    <XmlIgnore>
    Public Property Meisyo() As String = ""
    ''' <summary>
    ''' Meisyo2 and Meisyo3 are not serialized, so they are empty after reading from XML and must be
    ''' filled again in memory.
    ''' </summary>
    <XmlIgnore>
    Public Property Meisyo2() As String = ""
    <XmlIgnore>
    Public Property Meisyo3() As String = ""

    ''' <summary>
    ''' 数量
    ''' </summary>
    ''' <remarks>Pの場合定数以外使わない</remarks>
    <XmlAttribute>
    Public Property Suryo() As Long = 0
    '診療作業用配列
    <XmlIgnore>
    Public S(50) As Integer
    ''' <summary>
    ''' 内容方式
    ''' </summary>
    <XmlElement>
    Public Property Shishiki() As String = ""

    ''' <summary>
    ''' 標準回数
    ''' </summary>
    <XmlIgnore>
    Public HyojyunKaisu As Integer = 1

    ''' <summary>
    '''　項目区分
    '''　0 チャート
    '''　1 国試
    '''　2 国試
    ''' </summary>
    <XmlElement>
    Public Property Kbn() As Integer = 0
    ''' <summary>
    '''　項目区分 
    ''' </summary>
    ''' <remarks></remarks>
    <XmlIgnore>
    Public Property Mode() As Integer = 0
    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()

    End Sub

End Class
#End Region

#Region "診療チャート"
''' <summary>
''' 診療画面のクラス 
''' </summary>
Public Class DiagItem

    ''' <summary>
    ''' 患者コード
    ''' </summary>
    <XmlAttribute>
    Public KNo As String = ""
    ''' <summary>
    ''' 記載日付
    ''' </summary>
    <XmlAttribute>
    Public Kensabi As Date
    ''' <summary>
    ''' 主治医コード
    ''' </summary>
    <XmlAttribute>
    Public TantoIshi As String = ""
    ''' <summary>
    ''' 衛生士コード
    ''' </summary>
    <XmlAttribute>
    Public TantoEiseishi As String = ""
    ''' <summary>
    ''' ポイント 
    ''' </summary>
    <XmlAttribute>
    Public Point As Integer = 0

    ''' <summary>
    '''　診査指示書 
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public KensashiSave As String = ""
    ''' <summary>
    ''' 総合所見
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public Biko As String = ""

    ''' <summary>
    ''' データテーブル
    ''' </summary>
    <XmlElement>
    Public Data As List(Of DiagSubItem)

    ''' <summary>
    ''' Never saved, so a deserialized item always has False. Only code that sets it in memory marks
    ''' an item as new.
    ''' </summary>
    <XmlIgnore>
    Public NewFlg As Boolean = False

    ''' <summary>
    ''' Not written to XML; 51 slots, index 0 to 50.
    ''' </summary>
    <XmlIgnore>
    Public Kensashi(50) As Integer

    ''' <summary>
    ''' XmlSerializer needs this public parameterless constructor. Data stays Nothing until assigned
    ''' or read from XML.
    ''' </summary>
    Public Sub New()

    End Sub

End Class

''' <summary>
''' 診療データ詳細 
''' </summary>
''' <remarks></remarks>
Public Class DiagSubItem
    ''' <summary>
    ''' インデックス
    ''' </summary>
    <XmlAttribute>
    Public sNo As Integer = 0

    ''' <summary>
    ''' 記録数字
    ''' </summary>
    <XmlAttribute>
    Public Value As Integer = 0

    ''' <summary>
    ''' 記録座標
    ''' </summary>
    <XmlAttribute>
    Public X As Integer = 0
    ''' <summary>
    ''' 記録座標
    ''' </summary>
    <XmlAttribute>
    Public Y As Integer = 0

    ''' <summary>
    ''' XmlSerializer needs this public parameterless constructor.
    ''' </summary>
    Public Sub New()

    End Sub

End Class
#End Region
