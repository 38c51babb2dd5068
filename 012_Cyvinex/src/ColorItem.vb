''' <summary>
''' Carries display colours as "#" hex strings, each written as a child element whose default value
''' remains when the XML leaves that element out.
''' </summary>
Public Class ColorItem

    ' ポケット色（修結）
    <Xml.Serialization.XmlElement()> Public PocketSyuketsu As String = "#FF8A8A"
    ' ポケット色（排膿）
    <Xml.Serialization.XmlElement()> Public PocketHaino As String = "#FF8CF3"
    ' ポケット色（修結＋排膿）
    <Xml.Serialization.XmlElement()> Public PocketSyuketsuHaino As String = "#FF3D6F"
    ' ポケット色（ライン1）
    <Xml.Serialization.XmlElement()> Public PocketLine1 As String = "#0000FF"
    ' ポケット色（ライン2）
    <Xml.Serialization.XmlElement()> Public PocketLine2 As String = "#008000"
    ' ポケット色（背景）
    <Xml.Serialization.XmlElement()> Public PocketBackground As String = "#FFEAEA"
    ' プラーク色（背景）
    <Xml.Serialization.XmlElement()> Public PlaqueBackground As String = "#FFEAEA"

    ''' <summary>
    ''' XmlSerializer needs this public parameterless constructor to create the object before it
    ''' reads elements.
    ''' </summary>
    Public Sub New()

    End Sub

End Class
