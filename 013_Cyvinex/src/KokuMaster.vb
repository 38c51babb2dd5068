' Defines a master list for XmlSerializer: KokuMaster carries a MaxID attribute and its
' KokuMasterItem entries as repeated Items elements with no wrapper. Each item keeps its numeric
' and flag settings as attributes, and its text fields and MukoFlg as child elements. MaxID starts
' at 0 and Items stays Nothing until it is assigned or filled by deserialization.
Option Explicit On
Option Strict Off

Imports System.Collections.Generic
Imports System.Xml
Imports System.Xml.Serialization

''' <summary>告示クラス</summary>
Public Class KokuMaster

    ''' <summary>データの最大番号</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public MaxID As Integer

    ''' <summary>マスター内容</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Items As List(Of KokuMasterItem)
End Class

''' <summary>告示アイテム</summary>
Public Class KokuMasterItem

    ''' <summary>識別番号</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public ID As Integer = 0

    ''' <summary>元のID(数値)</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public OldID As String = ""

    ''' <summary>表示並び順</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public SortNo As Integer = 0

    ''' <summary>0:通常(黄色)、1:第１表(赤色)、2:第２表（緑色）</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public Mode As Integer = 0

    ''' <summary>簡易</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public EasyMode As Boolean = False

    ''' <summary>病期区分0:病期なし、1:初期急性、2:前期亜急性、3:中期亜急性、4:後期慢性急性</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public ByokiKbn As Integer = 0

    ''' <summary>特記区分 1:処置、2:薬剤</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public TokuteiKbn As Integer = 0

    ''' <summary>コマの幅</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public Width As Integer = 0

    ''' <summary>コマの高さ</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public Height As Integer = 100

    ''' <summary>’運動器診察の場合ture</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public ShikanFlg As Boolean = False

    ''' <summary>’自由診察の場合ture</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public ShidaiFlg As Boolean = False

    ''' <summary>
    ''' The text fields are elements, not attributes; an empty string is written as an empty
    ''' element, while Nothing leaves the element out.
    ''' </summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Color As String = ""

    <System.Xml.Serialization.XmlElement()> _
    Public Meisyo As String = ""

    <System.Xml.Serialization.XmlElement()> _
    Public Ryakumei As String = ""

    <System.Xml.Serialization.XmlElement()> _
    Public Biko As String = ""

    ''' <summary>
    ''' Unlike the other flags, MukoFlg is an element, so it is written as element text true or
    ''' false rather than as an attribute.
    ''' </summary>
    <System.Xml.Serialization.XmlElement()> _
    Public MukoFlg As Boolean = False
End Class
