''' <summary>
''' Holds one button's name, path and argument strings, each serialized as an XML attribute that
''' defaults to empty.
''' </summary>
Public Class ButtonItem

    ' ボタン名
    <Xml.Serialization.XmlAttribute()> Public Name As String = ""
    ' FullPath
    <Xml.Serialization.XmlAttribute()> Public Path As String = ""
    ' 引数
    <Xml.Serialization.XmlAttribute()> Public Arg As String = ""

End Class
