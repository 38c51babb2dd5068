' Pairs a BunruiMeisyo and a KomokuMeisyo as two XML attributes, both starting as empty strings.
Option Explicit On
Option Strict Off

Imports System.Xml
Imports System.Xml.Serialization

''' <summary>汎用項目名称（分類＆項目）</summary>
Public Class HanyoKomoku

    <System.Xml.Serialization.XmlAttribute()> _
    Public BunruiMeisyo As String = ""

    <System.Xml.Serialization.XmlAttribute()> _
    Public KomokuMeisyo As String = ""
End Class
