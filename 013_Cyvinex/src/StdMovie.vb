Option Explicit On
Option Strict Off

Imports System.Xml
Imports System.Xml.Serialization

''' <summary>動画ファイル名称</summary>
Public Class StdMovie

    ''' <summary>画像ファイル名称</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public Jpeg As String = ""

    ''' <summary>XMLファイル名称</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public XML As String = ""

    ''' <summary>動画ファイル名称</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public Video As String = ""
End Class
