' Holds a Cmd and a Display string as XML attributes, which can also be set through the
' two-argument constructor.
Option Explicit On
Option Strict Off

Imports System.Xml
Imports System.Xml.Serialization

Public Class WindowItem

    <System.Xml.Serialization.XmlAttribute()> _
    Public Property Cmd As String = ""


    <System.Xml.Serialization.XmlAttribute()> _
    Public Property Display As String = ""

    Public Sub New()

    End Sub

    Public Sub New(Cmd As String, Display As String)
        ' The parameters share the properties' names and VB ignores case, so the backing fields
        ' _Cmd and _Display are set directly.
        _Cmd = Cmd
        _Display = Display
    End Sub
End Class
