' Defines three XmlSerializer types: a priced master entry, a named set, and the set's entries,
' which are listed as repeated Items elements.
Option Explicit On
Option Strict Off

Imports System.Collections.Generic
Imports System.Xml
Imports System.Xml.Serialization

''' <summary>Quotationマスター</summary>
Public Class QuotationMasterItem

    <System.Xml.Serialization.XmlAttribute()> _
    Public Meisyo As String = ""

    <System.Xml.Serialization.XmlAttribute()> _
    Public Tanka As Single = 0.0

    <System.Xml.Serialization.XmlAttribute()> _
    Public Kbn As String = ""

    ''' <summary>
    ''' Color is the only default here that is not empty; it is a three-digit hex string.
    ''' </summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public Color As String = "#FFF"

    <System.Xml.Serialization.XmlElement()> _
    Public Biko As String = ""
End Class

''' <summary>
''' Items starts as Nothing until it is assigned or read.
''' </summary>
Public Class QuotationSetMaster

    <System.Xml.Serialization.XmlAttribute()> _
    Public Meisyo As String = ""

    ''' <summary>タブの並び順</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Items As List(Of QuotationSetMasterItem)

End Class

Public Class QuotationSetMasterItem

    ''' <summary>品名セット名称</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public Meisyo As String = ""

    <System.Xml.Serialization.XmlAttribute()> _
    Public Kbn As String = ""
End Class
