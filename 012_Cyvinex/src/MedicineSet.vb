''' <summary>
''' Names a group of plain integer IDs, and Items stays Nothing until it is assigned.
''' </summary>
Public Class MedicineSet

    ' 名称
    <Xml.Serialization.XmlAttribute()> Public Meisyo As String = ""
    ' IDリスト
    <Xml.Serialization.XmlElement()> Public Items As List(Of Integer)

    Public Sub New()

    End Sub

End Class
