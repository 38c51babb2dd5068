' Holds the Name, Path, Arg and TempFolder strings of one entry as XML attributes of a single
' element; each starts empty, so none is Nothing on a new instance.
Option Explicit On
Option Strict Off

Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO

''' <summary>外部プログラム設定クラス</summary>
Public Class ButtonItem

    <System.Xml.Serialization.XmlAttribute()> _
    Public Name As String = ""

    <System.Xml.Serialization.XmlAttribute()> _
    Public Path As String = ""

    <System.Xml.Serialization.XmlAttribute()> _
    Public Arg As String = ""

    <System.Xml.Serialization.XmlAttribute()> _
    Public TempFolder As String = ""

End Class
