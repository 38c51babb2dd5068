''' <summary>
''' One entry with an integer ID, a category string, a PDF flag and a name, all stored as XML
''' attributes.
''' </summary>
Public Class SyoreiItem

    <Xml.Serialization.XmlAttribute()> Public Property ID As Integer = 0
    <Xml.Serialization.XmlAttribute()> Public Property Kbn As String = ""
    <Xml.Serialization.XmlAttribute()> Public Property PDFFlg As Boolean = False
    <Xml.Serialization.XmlAttribute()> Public Property Meisyo As String = ""

End Class
