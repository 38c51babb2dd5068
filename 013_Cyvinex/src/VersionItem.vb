' Pairs an OldVersion and a NewVersion number as two Single XML attributes.
Option Explicit On
Option Strict Off

Imports System.Xml
Imports System.Xml.Serialization

''' <summary>バージョン変換クラス</summary>
Public Class VersionItem

    <System.Xml.Serialization.XmlAttribute()> _
    Public OldVersion As Single

    <System.Xml.Serialization.XmlAttribute()> _
    Public NewVersion As Single

    ''' <summary>
    ''' Declaring the two-argument constructor removes the implicit parameterless one, so this one
    ''' keeps the type usable by XmlSerializer.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(O As Single, N As Single)
        OldVersion = O
        NewVersion = N
    End Sub
End Class
