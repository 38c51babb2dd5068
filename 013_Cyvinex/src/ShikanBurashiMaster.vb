' Holds a MaxID attribute and a list of ShikanBurashiItem entries written as repeated Items
' elements, with each entry keeping all its values as attributes.
Option Explicit On
Option Strict Off

Imports System.Collections.Generic
Imports System.Xml
Imports System.Xml.Serialization

''' <summary>歯肉ブラシのマスター</summary>
Public Class ShikanBurashiMaster

    ''' <summary>データの最大番号</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public MaxID As Integer = 0

    <System.Xml.Serialization.XmlElement()> _
    Public Items As List(Of ShikanBurashiItem)

    ''' <summary>
    ''' The empty constructor gives XmlSerializer the public parameterless constructor it needs and
    ''' leaves Items as Nothing.
    ''' </summary>
    Sub New()

    End Sub
End Class

Public Class ShikanBurashiItem

    ''' <summary>識別番号</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public ID As Integer = 0

    <System.Xml.Serialization.XmlAttribute()> _
    Public Meisyo As String = ""

    <System.Xml.Serialization.XmlAttribute()> _
    Public Ryakumei As String = ""

    <System.Xml.Serialization.XmlAttribute()> _
    Public DesignKbn As String = ""

    <System.Xml.Serialization.XmlAttribute()> _
    Public Color As String = ""

    ''' <summary>表示並び順</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public SortNo As Integer = 0

    ''' <summary>
    ''' Serves the same role for each item; every field keeps its initializer.
    ''' </summary>
    Sub New()

    End Sub
End Class
