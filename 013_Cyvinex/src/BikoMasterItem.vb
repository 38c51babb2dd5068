' Defines one record whose name, Min, Max and DFlg are XML attributes and whose Biko text is a
' child element, all mapped by XmlSerializer.
Option Explicit On
Option Strict Off

Imports System.Xml
Imports System.Xml.Serialization

Public Class BikoMasterItem

    ''' <summary>名称</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public Meisyo As String = ""

    ''' <summary>内容</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Biko As String = ""

    ''' <summary>Min</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public Min As Single = 0.0

    ''' <summary>Max</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public Max As Single = 0.0

    ''' <summary>
    ''' Value-type attributes such as Min, Max and DFlg are always written, so a default item
    ''' carries them as 0, 0 and false.
    ''' </summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public DFlg As Boolean = False
End Class
