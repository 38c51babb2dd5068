Option Strict On
Imports System.Xml
Imports System.Xml.Serialization

#Region "NEW保存"
''' <summary>
''' Items is Nothing until assigned, so create the list before adding rows.
''' </summary>
Public Class KarteItem
    ''' <summary>
    ''' 患者コード
    ''' </summary>
    <XmlAttribute>
    Public KNo As String

    ''' <summary>
    ''' カルテ行情報
    ''' </summary>
    <XmlElement>
    Public Items As List(Of KarteSubItem)

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()

    End Sub

End Class
''' <summary>
''' カルテサブクラス
''' </summary>
''' <remarks></remarks>
Public Class KarteSubItem

    ''' <summary>
    ''' 患者コード
    ''' </summary>
    <XmlAttribute>
    Public KNo As String = ""

    ''' <summary>
    ''' 診療日
    ''' </summary>
    <XmlAttribute>
    Public Shinryobi As Date

    ''' <summary>
    ''' 担当者
    ''' </summary>
    <XmlAttribute>
    Public Tanto As String = ""

    ''' <summary>
    ''' 同一日付の場合のソート番号
    ''' </summary>
    <XmlAttribute>
    Public SortNo As Integer = 0

    ''' <summary>
    ''' 関連イメージ
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public Img As JobPicture

    ''' <summary>
    ''' 処置詳細
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public Comment As String = ""

    ''' <summary>
    '''診療指示書 
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public Property Shishikisave As String

    ''' <summary>
    ''' Not written to XML. VB array bounds are inclusive, so it has 51 slots, index 0 to 50.
    ''' </summary>
    <XmlIgnore>
    Public S(50) As Integer

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' SortNo orders rows that share the same Shinryobi.
    ''' </summary>
    Public Sub New(d As Date, sn As Integer)
        Shinryobi = d
        SortNo = sn
    End Sub

End Class
#End Region
