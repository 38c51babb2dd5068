''' <summary>
''' Links a JPEG name, an XML name and a video name, each an attribute that defaults to empty.
''' </summary>
Public Class StdMovie

    ' JPEG
    <Xml.Serialization.XmlAttribute()> Public Jpeg As String = ""
    ' XML
    <Xml.Serialization.XmlAttribute()> Public XML As String = ""
    ' アニメーションビデオ名
    <Xml.Serialization.XmlAttribute()> Public Video As String = ""

    Public Sub New()

    End Sub

End Class
