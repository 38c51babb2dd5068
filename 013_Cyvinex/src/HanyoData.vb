' Carries one value row keyed by KaruteNo, BunruiMeisyo and KomokuMeisyo as XML attributes, with
' the Biko text as a child element.
Option Explicit On
Option Strict Off

Imports System.Xml
Imports System.Xml.Serialization

Public Class HanyoData

    <System.Xml.Serialization.XmlAttribute()> _
    Public KaruteNo As String = ""

    <System.Xml.Serialization.XmlAttribute()> _
    Public BunruiMeisyo As String = ""

    <System.Xml.Serialization.XmlAttribute()> _
    Public KomokuMeisyo As String = ""

    <System.Xml.Serialization.XmlAttribute()> _
    Public Value As Double = 0.0

    ''' <summary>
    ''' Seteibi has no initializer, so a new row holds Date's default value, and XmlSerializer
    ''' writes that value as well.
    ''' </summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public Seteibi As Date

    <System.Xml.Serialization.XmlAttribute()> _
    Public OldID As Integer = 0

    <System.Xml.Serialization.XmlElement()> _
    Public Biko As String = ""
End Class
