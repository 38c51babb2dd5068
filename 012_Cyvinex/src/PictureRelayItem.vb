''' <summary>
''' Groups a chart number with two new file name strings, each serialized as an element that
''' defaults to empty.
''' </summary>
Public Class PictureRelayItem

    <Xml.Serialization.XmlElement()> Public KaruteNo As String = ""
    <Xml.Serialization.XmlElement()> Public NewJpeg As String = ""
    <Xml.Serialization.XmlElement()> Public NewXML As String = ""

End Class
