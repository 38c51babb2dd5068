' Carries three strings, KaruteNo, NewJpeg and NewXML, as XML child elements, each defaulting to
' empty.
Option Explicit On
Option Strict Off

Imports System.Xml
Imports System.Xml.Serialization

Public Class PictureRelayItem

    <System.Xml.Serialization.XmlElement()> _
    Public KaruteNo As String = ""

    <System.Xml.Serialization.XmlElement()> _
    Public NewJpeg As String = ""

    <System.Xml.Serialization.XmlElement()> _
    Public NewXML As String = ""
End Class
