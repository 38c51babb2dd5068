''' <summary>
''' Two answer records are kept as plain data for XmlSerializer, and each can be copied with Clone.
''' Every Integer property becomes an XML attribute and every String property becomes a child
''' element, each named exactly after its property because no name is given in the attribute. Clone
''' uses MemberwiseClone, so the copy gets the same field values. All the fields are Integer or
''' immutable String, so changing a property on the copy leaves the source unchanged.
''' </summary>
Public Class ElnozoShitsumonItem
    Implements ICloneable
    ''' <summary>
    ''' XmlSerializer always writes this Integer attribute, so an unanswered item is written as "0".
    ''' An attribute missing from the input XML is read back as 0, which means 0 cannot be told
    ''' apart from "not present".
    ''' </summary>
    <System.Xml.Serialization.XmlAttribute()>
    Property Shitsumon1 As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Sodan1 As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Sodan2 As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Sodan3 As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Sodan4 As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Sodan5 As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Sodan6 As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Sodan7 As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Sodan8 As Integer
    ''' <summary>
    ''' This String goes out as a child element, not an attribute. When the value is Nothing, the
    ''' element is left out on write and stays Nothing on read. An empty string is still written as
    ''' an empty element.
    ''' </summary>
    <System.Xml.Serialization.XmlElement()>
    Property Sodan8Other As String
    <System.Xml.Serialization.XmlAttribute()>
    Property Byoki1 As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Byoki2 As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Byoki3 As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Byoki4 As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Byoki5 As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Byoki6 As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Byoki7 As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Byoki8 As Integer
    <System.Xml.Serialization.XmlElement()>
    Property Byoki8Other As String
    <System.Xml.Serialization.XmlAttribute()>
    Property Byoki9 As Integer
    <System.Xml.Serialization.XmlElement()>
    Property Byoki9Other As String
    <System.Xml.Serialization.XmlAttribute()>
    Property Byoki10 As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Byoki11 As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Kitsuen As Integer
    ''' <summary>
    ''' These three smoking fields are independent Integers. Nothing here links them, so for example
    ''' KitsuenHonsu is not cleared when Kitsuen changes.
    ''' </summary>
    <System.Xml.Serialization.XmlAttribute()>
    Property KitsuenHonsu As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property KitsuenYear As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Shitsumon5 As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Shitsumon6 As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Shitsumon6m As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Shitsumon6d As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Shitsumon6e As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Shitsumon7 As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Shitsumon8 As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Shitsumon9 As Integer

    ''' <summary>
    ''' A shallow copy is enough here because no member holds a mutable reference. A new property of
    ''' array or object type would be shared between the copy and the source unless it were copied
    ''' here too.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim c As ElnozoShitsumonItem = DirectCast(Me.MemberwiseClone(), ElnozoShitsumonItem)
        Return c
    End Function
End Class

''' <summary>
''' This record follows the same XML layout as the class above: Integer properties become attributes
''' named after the property, and String properties become optional child elements.
''' </summary>
Public Class ElnozoShisyuItem
    Implements ICloneable
    <System.Xml.Serialization.XmlAttribute()>
    Property Hyoka1 As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Hyoka2 As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Hyoka3 As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Hyoka4 As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Hyoka5 As Integer
    ''' <summary>
    ''' Hyoka3Other and Hyoka4Other sit beside their Integer items but are not checked against them.
    ''' A text value is kept and written whatever Hyoka3 or Hyoka4 holds.
    ''' </summary>
    <System.Xml.Serialization.XmlElement()>
    Property Hyoka3Other As String
    <System.Xml.Serialization.XmlElement()>
    Property Hyoka4Other As String
    <System.Xml.Serialization.XmlAttribute()>
    Property Tsuchi1 As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Tsuchi2 As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Tsuchi3 As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Tsuchi4 As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Tsuchi5 As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Tsuchi6 As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Kakunin1 As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Kakunin2 As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Kakunin3 As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Kakunin4 As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Kakunin5 As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Kakunin6 As Integer
    <System.Xml.Serialization.XmlAttribute()>
    Property Kakunin7 As Integer
    ''' <summary>
    ''' XML names are case-sensitive, so the attribute is written as "SHISYU" exactly. Renaming the
    ''' property would stop it reading from existing files.
    ''' </summary>
    <System.Xml.Serialization.XmlAttribute()>
    Property SHISYU As Integer
    <System.Xml.Serialization.XmlElement()>
    Property TsuchiOther As String
    <System.Xml.Serialization.XmlElement()>
    Property Kakunin7Other As String

    ''' <summary>
    ''' This works the same way as the Clone above. The cast cannot fail, because MemberwiseClone
    ''' returns an object of the runtime type of Me.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim c As ElnozoShisyuItem = DirectCast(Me.MemberwiseClone(), ElnozoShisyuItem)
        Return c
    End Function
End Class
