' Maps the medicine master for XmlSerializer: MedicineMaster holds a MaxID attribute and its
' MedicineMasterItem entries as repeated Items elements. Each item keeps its settings as
' attributes and six Biko texts and colours as child elements. MedicineYoho carries the three
' usage fields again on their own.
Option Explicit On
Option Strict Off

Imports System.Collections.Generic
Imports System.Xml
Imports System.Xml.Serialization

''' <summary>
''' MaxID has no initializer and starts at 0; Items starts as Nothing.
''' </summary>
Public Class MedicineMaster

    ''' <summary>データの最大番号</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public MaxID As Integer

    ''' <summary>マスター内容</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Items As List(Of MedicineMasterItem)
End Class

Public Class MedicineMasterItem

    ''' <summary>識別番号</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public ID As Integer = 0

    ''' <summary>
    ''' Meisyo is an auto-property with an initializer rather than a field, and XmlSerializer maps
    ''' it to an attribute just like the public fields.
    ''' </summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public Property Meisyo As String = ""

    ''' <summary>薬剤区分</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public Kbn As MedicineKbnEnum

    ''' <summary>用法 0:未設定、1:毎日、2:隔日、3:週１回、1:内服（食前）、2:内服（食後）、3:外用（患部）</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public Yoho As String = ""


    ''' <summary>用法毎回数</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public YohoKaisu As Integer = 0

    ''' <summary>容量</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public Yoryo As String = ""

    ''' <summary>容量単位、Yoryoがマスター参照か数値かを示す </summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public YoryoTani As String = ""

    ''' <summary>処方量</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public Syohoryo As Integer = 0

    ''' <summary>処方単位 0:ml、1:g、2:錠、 7:シリンジ、8:包、</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public SyohoTani As String = ""

    ''' <summary>カルテコード</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public KaruteCode As String = ""

    ''' <summary>容量の文字列が演算子を含む場合0:辞書参照、1:数字＋単位、2:数字、3数式</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public YoryoEnzanFlg As Boolean = False

    ''' <summary>
    ''' The three colour elements and three text elements each default to an empty string, so a new
    ''' item writes six empty elements.
    ''' </summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Biko1Color As String = ""

    <System.Xml.Serialization.XmlElement()> _
    Public Biko2Color As String = ""

    <System.Xml.Serialization.XmlElement()> _
    Public Biko3Color As String = ""

    <System.Xml.Serialization.XmlElement()> _
    Public Biko1 As String = ""

    <System.Xml.Serialization.XmlElement()> _
    Public Biko2 As String = ""

    <System.Xml.Serialization.XmlElement()> _
    Public Biko3 As String = ""
End Class

''' <summary>
''' Yoho, SyohoTani and YohoKaisu have the same names, types and defaults as in MedicineMasterItem,
''' so values can be copied across member by member.
''' </summary>
Public Class MedicineYoho

    ''' <summary>用法</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public Yoho As String = ""

    ''' <summary>処方単位 0:ml、1:g、2:錠、 7:シリンジ、8:包、</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public SyohoTani As String = ""

    ''' <summary>用法毎回数</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public YohoKaisu As Integer = 0

End Class
