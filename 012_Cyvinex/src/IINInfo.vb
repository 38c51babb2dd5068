' Holds text fields serialized as XML elements, plus a validity date, an ID string and three flags
' serialized as attributes. Every string starts empty, so an unset field is written as an empty
' element rather than left out.
Imports System.Xml.Serialization

Public Class IINInfo
    <XmlElement()>
    Public Name As String = ""
    <XmlElement()>
    Public ZIP As String = ""
    <XmlElement()>
    Public J1 As String = ""
    <XmlElement()>
    Public J2 As String = ""
    <XmlElement()>
    Public TEL As String = ""
    <XmlElement()>
    Public FAX As String = ""
    <XmlElement()>
    Public Mail As String = ""
    <XmlElement()>
    Public URL As String = ""
    <XmlElement()>
    Public Other1 As String = ""
    <XmlElement()>
    Public Other2 As String = ""
    <XmlElement()>
    Public Zairyoten As String = ""
    <XmlElement()>
    Public ZairyotenTantosya As String = ""
    <XmlElement()>
    Public ZairyotenTEL As String = ""

    ''' <summary>
    ''' Nothing here gives Date.MinValue, and that value is written to the attribute when no date is
    ''' set.
    ''' </summary>
    <XmlAttribute()>
    Public YukoKigen As Date = Nothing
    <XmlAttribute()>
    Public PID As String = ""
    <XmlAttribute()>
    Public Trial As Boolean = False
    <XmlAttribute()>
    Public GetsujiFlg As Boolean = False
    <XmlAttribute()>
    Public LightFlg As Boolean = False
End Class
