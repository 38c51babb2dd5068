''' <summary>
''' Tracks the highest ID in use and holds a list of SyoreiItem entries.
''' </summary>
Public Class Syorei

    <Xml.Serialization.XmlAttribute()> Public MaxID As Integer = 0
    ''' <summary>
    ''' Nothing until it is deserialized or assigned.
    ''' </summary>
    <Xml.Serialization.XmlElement()> Public Items As List(Of SyoreiItem)

End Class
