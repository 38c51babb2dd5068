' Wraps a MaxID attribute and a list of SyoreiItem entries, written as repeated Items elements;
' each entry keeps its values as attributes on auto-properties.
Option Explicit On
Option Strict Off

Imports System.Xml
Imports System.Xml.Serialization

''' <summary>処置レジメ</summary>
Public Class Syorei

    <System.Xml.Serialization.XmlAttribute()> _
    Public MaxID As Integer = 0

    <System.Xml.Serialization.XmlElement()> _
    Public Items As List(Of SyoreiItem)

    ''' <summary>
    ''' Public parameterless constructor for XmlSerializer; Items is not created here and stays
    ''' Nothing.
    ''' </summary>
    Sub New()

    End Sub
End Class


''' <summary>処置レジメ</summary>
Public Class SyoreiItem

    <System.Xml.Serialization.XmlAttribute()> _
    Public Property ID As Integer = 0

    ''' <summary>1:処置、2:薬品、3:鍼灸、4:針灸, 5:針灸（引き間隔）、6:針灸（継続）</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public Property Kbn As String = ""

    ''' <summary>２：PDF出力</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public Property PDFFlg As Boolean = False

    <System.Xml.Serialization.XmlAttribute()> _
    Public Property Meisyo As String = ""

    <System.Xml.Serialization.XmlAttribute()> _
    Public Property OLD_ID As Integer = 0

    ''' <summary>
    ''' Leaves every property at its initializer: ID and OLD_ID at 0, Kbn and Meisyo empty, and
    ''' PDFFlg False.
    ''' </summary>
    Sub New()

    End Sub
End Class
