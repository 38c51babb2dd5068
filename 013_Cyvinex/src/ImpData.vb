Option Strict On
Imports System.Xml
Imports System.Xml.Serialization

#Region "マスタIFコード"
#End Region

#Region "インプラント（入力）"
''' <summary>
''' Items is Nothing until assigned, so create the list before adding implants.
''' </summary>
Public Class ImpItem
    ''' <summary>
    ''' 患者コード
    ''' </summary>
    <XmlAttribute>
    Public KNo As String = ""

    ''' <summary>
    ''' インプラント情報
    ''' </summary>
    <XmlElement>
    Public Items As List(Of ImpSubItem)

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()

    End Sub

End Class

''' <summary>
''' インプラント情報
''' </summary>
Public Class ImpSubItem
    Implements ICloneable

    ''' <summary>
    ''' 種別
    ''' </summary>
    <XmlAttribute>
    Public Type As EnumImplant

    ''' <summary>
    ''' 診療日
    ''' </summary>
    <XmlAttribute>
    Public Shinryobi As Date

    ''' <summary>
    ''' インプラント製品
    ''' </summary>
    ''' <remarks>末尾１未満はコードとしてそれ以降がマスタ検索へ</remarks>
    <XmlAttribute>
    Public Product As String = ""
    ''' <summary>
    ''' シリアル番号
    ''' </summary>
    ''' <remarks></remarks>
    <XmlAttribute>
    Public SerialNo As String = ""
    ''' <summary>
    ''' 補綴物入力
    ''' </summary>
    ''' <remarks></remarks>
    <XmlAttribute>
    Public Hotetsu As String = ""
    ''' <summary>
    ''' 直径
    ''' </summary>
    ''' <remarks></remarks>
    <XmlAttribute>
    Public Diameter As String = ""

    ''' <summary>
    ''' アバットメント
    ''' </summary>
    ''' <remarks></remarks>
    <XmlAttribute>
    Public Abutment As String = ""
    ''' <summary>
    ''' 長さ
    ''' </summary>
    ''' <remarks></remarks>
    <XmlAttribute>
    Public Length As String = ""
    ''' <summary>
    ''' 備考
    ''' </summary>
    ''' <remarks></remarks>
    <XmlAttribute>
    Public Biko As String = ""

    ''' <summary>
    ''' 英字
    ''' </summary>
    ''' <remarks></remarks>
    <XmlAttribute>
    Public Born As String = ""

    ''' <summary>
    ''' メソストラクチャー
    ''' </summary>
    ''' <remarks></remarks>
    <XmlAttribute>
    Public Mesostructure As String = ""

    ''' <summary>
    ''' スーパーストラクチャー
    ''' </summary>
    ''' <remarks></remarks>
    <XmlAttribute>
    Public Superstructure As String = ""

    ''' <summary>
    '''診療指示書 
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public ShishikiSave As String = ""

    ''' <summary>
    ''' Not written to XML; 51 slots, index 0 to 50.
    ''' </summary>
    <XmlIgnore>
    Public Shishiki(50) As Integer

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()

    End Sub


    ''' <summary>
    ''' MemberwiseClone is shallow. The clone shares the same Shishiki array with the original, so
    ''' changing an element in either one changes both. String fields are immutable, so reassigning
    ''' them on the clone leaves the original unchanged.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim cln As ImpSubItem
        cln = DirectCast(Me.MemberwiseClone(), ImpSubItem)
        Return cln
    End Function

End Class
#End Region
