' Maps one Meisyo string and two Boolean flags to XML attributes; a new instance has an empty name
' and both flags False.
Option Explicit On
Option Strict Off

Imports System.Xml
Imports System.Xml.Serialization

''' <summary>汎用項目分類</summary>
Public Class HanyoBunrui

    <System.Xml.Serialization.XmlAttribute()> _
    Public Meisyo As String = ""

    <System.Xml.Serialization.XmlAttribute()> _
    Public DateFlg As Boolean = False

    <System.Xml.Serialization.XmlAttribute()> _
    Public ValueFlg As Boolean = False
End Class
