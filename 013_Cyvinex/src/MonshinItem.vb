' Holds one record of Integer, Boolean and String auto-properties, each written by XmlSerializer
' as a child element, and copies itself through Clone. The String properties have no initializers,
' so they start as Nothing. They are left out of the XML when written and stay Nothing after
' reading a file that lacks them. HaburashiJikan is the only property given an explicit starting
' value.
Option Explicit On
Option Strict Off

Imports System.Xml
Imports System.Xml.Serialization

''' <summary>
''' Clone gives a separate instance whose changes do not reach the original, as long as every member
''' stays a value type or an immutable type.
''' </summary>
Public Class MonshinItem
    Implements ICloneable

    ''' <summary>発作時間（分）</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Property HaburashiJikan As Integer = 0

    ''' <summary>羽ぶるい（眉間）</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Property HaburashiSyukan1 As Boolean

    ''' <summary>羽ぶるい（額）</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Property HaburashiSyukan2 As Boolean

    ''' <summary>羽ぶるい（頸）</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Property HaburashiSyukan3 As Boolean

    ''' <summary>羽ぶるい（顎）</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Property HaburashiSyukan4 As Boolean

    ''' <summary>羽ぶるい（耳）</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Property HaburashiSyukan5 As Boolean

    ''' <summary>羽ぶるい（くしゃみ）</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Property HaburashiSyurui1 As Boolean

    ''' <summary>羽ぶるい（涙）</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Property HaburashiSyurui2 As Boolean

    ''' <summary>羽ぶるい（鼻水）</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Property HaburashiSyurui3 As Boolean

    ''' <summary>環境区分０：屋外、１：屋内</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Property KansyokuKbn As Integer

    ''' <summary>羽ぶるい（その他）選択</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Property SyukantekiInryoFlg As Boolean

    ''' <summary>羽ぶるい（その他）内容</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Property SyukantekiInryoString As String

    ''' <summary>捻転（没頭）</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Property Kitsuen2Flg As Boolean

    ''' <summary>捻転（その他）内容</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Property KitsuenString As String

    ''' <summary>捻転（その他）ベリベリ</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Property Kitsuen3Flg As Boolean

    ''' <summary>睡眠時間（時間）</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Property SuiminJikan As Integer

    ''' <summary>食生活</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Property Syokuseikatsu As String

    ''' <summary>羽ぶるい</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Property Haburashi As String

    ''' <summary>治療（手術治療）</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Property ChiryoCIn As Boolean

    ''' <summary>治療（内科通院治療）</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Property ChiryoCC As Boolean

    ''' <summary>治療（内科治療併用）</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Property ChiryoCP As Boolean

    ''' <summary>治療（内科治療）</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Property ChiryoP As Boolean

    ''' <summary>治療（脳神経科学治療）</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Property ChiryoB As Boolean

    ''' <summary>治療（脳神経科治療併用）</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Property ChiryoB1 As Boolean

    ''' <summary>治療（脳神経科治療）</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Property ChiryoB2 As Boolean

    ''' <summary>治療（その他）</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Property ChiryoOther As String

    ''' <summary>
    ''' MemberwiseClone makes a shallow copy. Integer and Boolean values are copied, and String
    ''' references are shared, which does no harm because strings cannot change in place. A member
    ''' of a mutable reference type, such as a list, would be shared between the two copies.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        ' Assigning the Object result to a MonshinItem variable relies on Option Strict Off to
        ' allow the implicit narrowing conversion.
        Dim c As MonshinItem = MemberwiseClone()
        ' Callers receive Object and must convert it back to MonshinItem.
        Return c
    End Function
End Class
