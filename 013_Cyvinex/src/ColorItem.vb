Option Explicit On
Option Strict Off

Imports System.Xml
Imports System.Xml.Serialization

''' <summary>ポケットシートの色</summary>
Public Class ColorItem

    ''' <summary>主訴ライン</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public PocketSyuketsu As String = "#FF8A8A"

    ''' <summary>輩納ライン</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public PocketHaino As String = "#FF8CF3"

    ''' <summary>主訴・輩納ベースライン</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public PocketSyuketsuHaino As String = "#FF3D6F"

    ''' <summary>No1,方眼１cm間隔ライン色</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public PocketLine1 As String = "#0000FF"

    ''' <summary>No2,方眼１個間隔ライン色</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public PocketLine2 As String = "#008000"

    ''' <summary>ポケットシートの背景色</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public PocketBackground As String = "#FFEAEA"

    ''' <summary>ポケットシート一覧の背景色</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public PlaqueBackground As String = "#FFEAEA"

    ''' <summary>No4、印刷用4mmライン色</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Pocket4mm As String = "#000000"

End Class
