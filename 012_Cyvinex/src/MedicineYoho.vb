''' <summary>
''' Holds a usage pattern with the same three member names and types as MedicineMasterItem.
''' </summary>
Public Class MedicineYoho

    ' 用法
    <Xml.Serialization.XmlAttribute()> Public Yoho As String = ""
    ' 処方量単位
    <Xml.Serialization.XmlAttribute()> Public SyohoTani As String = ""
    ' 用法/日
    <Xml.Serialization.XmlAttribute()> Public YohoKaisu As Integer = 0

    Public Sub New()

    End Sub

End Class
