''' <summary>
''' Defines XML-serialized records for quotations and for RC results with their masters.
''' QuotationDataItem owns lists of QuotationItem lines and JobPicture entries, alongside amounts
''' held as Long. RCItem owns RCSubItem entries, and RCMaster owns RCMasterItem entries, each with
''' RCMasterSubItem ranges. Both RCItem and RCMaster carry a MasterNo. XmlSerializer constructs each
''' object before applying the XML, so members with initializers keep those values when their
''' attribute or element is absent.
''' </summary>
Public Class QuotationItem
    <System.Xml.Serialization.XmlAttribute()> Public Property Meisyo As String = ""
    <System.Xml.Serialization.XmlAttribute()> Public Property Tanka As Long = 0
    <System.Xml.Serialization.XmlAttribute()> Public Property Suryo As Long = 0
    <System.Xml.Serialization.XmlAttribute()> Public Property Color As String = ""
    ''' <summary>
    ''' S is never serialized; New Integer(50) {} gives 51 elements, indexes 0 through 50, all 0,
    ''' and each QuotationItem gets its own array.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> Public S() As Integer = New Integer(50) {}

    <System.Xml.Serialization.XmlElement()> Public Property Shishiki As String = ""
    <System.Xml.Serialization.XmlElement()> Public Property Biko As String = ""
End Class
Public Class QuotationDataItem
    ''' <summary>
    ''' QI and Pictures start as empty lists, so items can be added to a new object without a
    ''' Nothing check; each entry is written as a separate QI or Pictures element.
    ''' </summary>
    <System.Xml.Serialization.XmlElement()> Public QI As New List(Of QuotationItem)
    <System.Xml.Serialization.XmlElement()> Public Pictures As New List(Of JobPicture)
    <System.Xml.Serialization.XmlElement()> Public Biko As String = ""
    <System.Xml.Serialization.XmlAttribute()> Public Nebiki As Long = 0
    <System.Xml.Serialization.XmlAttribute()> Public Nyukin As Long = 0
    ''' <summary>
    ''' Sakuseibi is a Date and is written in XML date-time form, whereas YukoKigen is free text
    ''' saved unchanged.
    ''' </summary>
    <System.Xml.Serialization.XmlAttribute()> Public Sakuseibi As Date
    <System.Xml.Serialization.XmlAttribute()> Public YukoKigen As String = ""
    <System.Xml.Serialization.XmlAttribute()> Public Syohizei As Long = 0
    <System.Xml.Serialization.XmlAttribute()> Public Syokei As Long = 0
    <System.Xml.Serialization.XmlAttribute()> Public Gokei As Long = 0
    <System.Xml.Serialization.XmlAttribute()> Public Meisyo As String = ""
    <System.Xml.Serialization.XmlAttribute()> Public KNo As String = ""
    <System.Xml.Serialization.XmlAttribute()> Public ID As String = ""
    <System.Xml.Serialization.XmlAttribute()> Public TantoIshi As String = ""
    <System.Xml.Serialization.XmlAttribute()> Public TantoEiseishi As String = ""
    <System.Xml.Serialization.XmlAttribute()> Public QBango As String = ""
    <System.Xml.Serialization.XmlAttribute()> Public KeiyakuFlg As Boolean = False
    <System.Xml.Serialization.XmlAttribute()> Public NyukinFlg As Boolean = False

    <System.Xml.Serialization.XmlIgnore()> Public Filename As String = ""
End Class
Public Class RCItem
    <System.Xml.Serialization.XmlAttribute()> Public Property KNo As String = ""
    <System.Xml.Serialization.XmlAttribute()> Public Property Kensabi As Date
    <System.Xml.Serialization.XmlAttribute()> Public Property TantoIshi As String = ""
    <System.Xml.Serialization.XmlAttribute()> Public Property TantoEiseishi As String = ""
    <System.Xml.Serialization.XmlAttribute()> Public Property HanteiImage As String = ""
    ''' <summary>
    ''' MasterNo defaults to 1 here but to 0 in RCMaster, so a result with no MasterNo attribute
    ''' loads as 1.
    ''' </summary>
    <System.Xml.Serialization.XmlAttribute()> Public Property MasterNo As Integer = 1
    ''' <summary>
    ''' Unlike the quotation lists, Items has no initializer, so it is Nothing on a newly
    ''' constructed RCItem.
    ''' </summary>
    <System.Xml.Serialization.XmlElement()> Public Property Items As List(Of RCSubItem)
    <System.Xml.Serialization.XmlElement()> Public Property Biko As String = ""
End Class
Public Class RCSubItem
    <System.Xml.Serialization.XmlAttribute()> Public Property Meisyo As String = ""
    <System.Xml.Serialization.XmlAttribute()> Public Property Hyoka As Integer = 0
    <System.Xml.Serialization.XmlAttribute()> Public Property HyokaChart As Double = 0
    <System.Xml.Serialization.XmlAttribute()> Public Property HyokaMeisyo As String = ""
    <System.Xml.Serialization.XmlAttribute()> Public Property Value As Double = 0
    <System.Xml.Serialization.XmlElement()> Public Biko As String = ""

    ''' <summary>
    ''' SetFlg is never saved, so every loaded RCSubItem has it False.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> Public SetFlg As Boolean = False
    ''' <summary>
    ''' XmlSerializer requires this parameterless constructor, because declaring the one that takes
    ''' m removes the implicit one.
    ''' </summary>
    Sub New()

    End Sub
    Sub New(ByVal m As String)
        Meisyo = m
    End Sub
End Class
Public Class RCMaster
    <System.Xml.Serialization.XmlAttribute()> Public Property MaxContents As Integer = 0
    <System.Xml.Serialization.XmlAttribute()> Public Property MasterNo As Integer = 0
    <System.Xml.Serialization.XmlAttribute()> Public Property GraphColor As String = ""
    <System.Xml.Serialization.XmlAttribute()> Public Property MasterName As String = ""
    <System.Xml.Serialization.XmlAttribute()> Public Property MenuCount As Integer = 16
    <System.Xml.Serialization.XmlAttribute()> Public Property MukoFlg As Boolean = False
    <System.Xml.Serialization.XmlElement()> Public Property Items As List(Of RCMasterItem)
    Sub New()

    End Sub
End Class
Public Class RCMasterItem
    <System.Xml.Serialization.XmlAttribute()> Public Meisyo As String = ""
    <System.Xml.Serialization.XmlAttribute()> Public Relation As Integer = 0
    <System.Xml.Serialization.XmlAttribute()> Public Level As Integer = 0
    <System.Xml.Serialization.XmlAttribute()> Public UseValue As Boolean = False
    <System.Xml.Serialization.XmlAttribute()> Public StdValue As Integer
    <System.Xml.Serialization.XmlElement()> Public SubItems As List(Of RCMasterSubItem)

    ''' <summary>
    ''' The reading an item's value is taken from (Relation). 0, the default, is none.
    ''' </summary>
    Public Enum RelationEnum
        ''' <summary>
        ''' Members after PCR count on from 1, so PI4 is 2 and Nenrei is 6; Relation is a plain
        ''' Integer, so saved files hold the number, not the name.
        ''' </summary>
        PCR = 1
        PI4
        PI6
        BOP
        CPI
        Nenrei
    End Enum
End Class
Public Class RCMasterSubItem
    <System.Xml.Serialization.XmlAttribute()> Public Meisyo As String = ""
    ''' <summary>
    ''' Min and Max both default to 0, and nothing here checks that Min does not exceed Max.
    ''' </summary>
    <System.Xml.Serialization.XmlAttribute()> Public Min As Single = 0
    <System.Xml.Serialization.XmlAttribute()> Public Max As Single = 0
    <System.Xml.Serialization.XmlElement()> Public Biko As String = ""
End Class
