''' <summary>
''' Stores questionnaire answers as child XML elements, mixing Boolean check boxes, Integer choices
''' and free text, and it offers Clone to copy them. Every member is a Boolean, an Integer or a
''' String, so the shallow copy made by MemberwiseClone shares no mutable state with its source.
''' </summary>
Public Class MonshinItem
    Implements ICloneable

    ''' <summary>
    ''' This is the only member with an explicit initializer, and the others take their type
    ''' defaults: False, 0 or Nothing.
    ''' </summary>
    <Xml.Serialization.XmlElement()> Public Property HaburashiJikan As Integer = 0
    ''' <summary>
    ''' These are five separate Booleans, so more than one can be True at the same time.
    ''' </summary>
    <Xml.Serialization.XmlElement()> Public Property HaburashiSyukan1 As Boolean
    <Xml.Serialization.XmlElement()> Public Property HaburashiSyukan2 As Boolean
    <Xml.Serialization.XmlElement()> Public Property HaburashiSyukan3 As Boolean
    <Xml.Serialization.XmlElement()> Public Property HaburashiSyukan4 As Boolean
    <Xml.Serialization.XmlElement()> Public Property HaburashiSyukan5 As Boolean
    ''' <summary>
    ''' Three independent flags, so any combination, including none, can be stored.
    ''' </summary>
    <Xml.Serialization.XmlElement()> Public Property HaburashiSyurui1 As Boolean
    <Xml.Serialization.XmlElement()> Public Property HaburashiSyurui2 As Boolean
    <Xml.Serialization.XmlElement()> Public Property HaburashiSyurui3 As Boolean
    ''' <summary>
    ''' Stored as a plain Integer, so nothing here limits which values are allowed.
    ''' </summary>
    <Xml.Serialization.XmlElement()> Public Property KansyokuKbn As Integer
    <Xml.Serialization.XmlElement()> Public Property SyukantekiInryoFlg As Boolean
    ''' <summary>
    ''' String properties start as Nothing, and XmlSerializer omits a Nothing element when it
    ''' writes.
    ''' </summary>
    <Xml.Serialization.XmlElement()> Public Property SyukantekiInryoString As String
    <Xml.Serialization.XmlElement()> Public Property Kitsuen2Flg As Boolean
    <Xml.Serialization.XmlElement()> Public Property KitsuenString As String
    <Xml.Serialization.XmlElement()> Public Property Kitsuen3Flg As Boolean
    <Xml.Serialization.XmlElement()> Public Property SuiminJikan As Integer
    <Xml.Serialization.XmlElement()> Public Property Syokuseikatsu As String
    <Xml.Serialization.XmlElement()> Public Property Haburashi As String
    <Xml.Serialization.XmlElement()> Public Property ChiryoCIn As Boolean
    <Xml.Serialization.XmlElement()> Public Property ChiryoCC As Boolean
    <Xml.Serialization.XmlElement()> Public Property ChiryoCP As Boolean
    <Xml.Serialization.XmlElement()> Public Property ChiryoP As Boolean
    <Xml.Serialization.XmlElement()> Public Property ChiryoB As Boolean
    <Xml.Serialization.XmlElement()> Public Property ChiryoOther As String

    ''' <summary>
    ''' Returns Object as ICloneable requires, so callers must cast the result back to MonshinItem.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone

        Dim c As MonshinItem = DirectCast(MemberwiseClone(), MonshinItem)
        Return c

    End Function

End Class
