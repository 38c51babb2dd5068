''' <summary>
''' Holds print-layout data that XmlSerializer reads and writes. XmlAttribute members become
''' attributes, XmlElement members become child elements, and XmlIgnore members exist only in
''' memory. PictureRectange is the shared box of X, Y, W, H and PageIndex, used by rectangles, notes
''' and picture slots. PamphletPrint, OrthoPrint and PicturePosition are the top-level records. Each
''' keeps its own GroupMei, Meisyo, SortNo and Others list, plus path and file-name members that
''' never reach the XML.
''' </summary>
Public Class PrintRectanges
    Public Sub New()
        ' Integer fields already start at 0, so this restates the default; XmlSerializer calls
        ' this parameterless constructor before filling fields from the XML.
        Me.PageIndex = 0
    End Sub
    <System.Xml.Serialization.XmlAttribute()> Public LineColor As String
    <System.Xml.Serialization.XmlAttribute()> Public FillColor As String
    <System.Xml.Serialization.XmlAttribute()> Public Fill As Boolean
    <System.Xml.Serialization.XmlAttribute()> Public PenWidth As Integer
    <System.Xml.Serialization.XmlAttribute()> Public PageIndex As Integer
    ''' <summary>
    ''' Print is written as a child element with its own PageIndex attribute, so a rectangle's page
    ''' can be recorded both here and inside Print.
    ''' </summary>
    <System.Xml.Serialization.XmlElement()> Public Print As PictureRectange
End Class
Public Class PrintLine
    Public Sub New()
        Me.PageIndex = 0
    End Sub
    <System.Xml.Serialization.XmlAttribute()> Public LineColor As String
    <System.Xml.Serialization.XmlAttribute()> Public PenWidth As Integer
    <System.Xml.Serialization.XmlAttribute()> Public x1 As Integer
    <System.Xml.Serialization.XmlAttribute()> Public x2 As Integer
    <System.Xml.Serialization.XmlAttribute()> Public y1 As Integer
    <System.Xml.Serialization.XmlAttribute()> Public y2 As Integer
    <System.Xml.Serialization.XmlAttribute()> Public PageIndex As Integer


End Class
Public Class PamphletPrint
    ''' <summary>
    ''' XmlSerializer runs this initializer before applying attributes, so a missing GroupMei loads
    ''' as an empty string, while Meisyo, having no initializer, stays Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlAttribute()> Public GroupMei As String = ""
    <System.Xml.Serialization.XmlAttribute()> Public Meisyo As String
    <System.Xml.Serialization.XmlAttribute()> Public SortNo As Integer = 0

    ''' <summary>
    ''' Each list item is written as its own Others element directly under the parent, with no
    ''' wrapping element; with no initializer, a newly built object holds Nothing here.
    ''' </summary>
    <System.Xml.Serialization.XmlElement()> Public Others As List(Of BikoPositionItem)
    ''' <summary>
    ''' PDFPath, FileName, JpegName and PPXMLFile are never written or read, so a deserialized
    ''' object has them only at their initial values.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> Public PDFPath As String
    <Xml.Serialization.XmlIgnore()> Public Property FileName As String
    <Xml.Serialization.XmlIgnore()> Public Property JpegName As String
    <Xml.Serialization.XmlIgnore()> Public Property PPXMLFile As String = ""

End Class
Public Class OrthoPrint
    <System.Xml.Serialization.XmlAttribute()> Public GroupMei As String = ""
    <System.Xml.Serialization.XmlAttribute()> Public Meisyo As String
    <System.Xml.Serialization.XmlAttribute()> Public SortNo As Integer = 0
    <System.Xml.Serialization.XmlAttribute()> Public Mode As Integer = 0
    <System.Xml.Serialization.XmlAttribute()> Public ImageIndex As Integer = 0

    <System.Xml.Serialization.XmlElement()> Public Others As List(Of BikoPositionItem)
    <System.Xml.Serialization.XmlElement()> Public Pic As PictureRectange

    <Xml.Serialization.XmlIgnore()> Public PDFPath As String
    <Xml.Serialization.XmlIgnore()> Public Property FileName As String
    <Xml.Serialization.XmlIgnore()> Public Property JpegName As String
    <Xml.Serialization.XmlIgnore()> Public Property PPXMLFile As String = ""

End Class

Public Class PicturePosition
    <System.Xml.Serialization.XmlAttribute()> Public GroupMei As String = ""
    <System.Xml.Serialization.XmlAttribute()> Public Meisyo As String
    <System.Xml.Serialization.XmlAttribute()> Public SortNo As Integer = 0
    <System.Xml.Serialization.XmlAttribute()> Public Image32W As Integer
    <System.Xml.Serialization.XmlAttribute()> Public Image32H As Integer
    <System.Xml.Serialization.XmlAttribute()> Public Image43W As Integer
    <System.Xml.Serialization.XmlAttribute()> Public Image43H As Integer
    <System.Xml.Serialization.XmlAttribute()> Public Count As Integer
    <System.Xml.Serialization.XmlAttribute()> Public PlaquePrintKbn As Integer
    <System.Xml.Serialization.XmlAttribute()> Public PocketPrintKbn As Integer

    <System.Xml.Serialization.XmlAttribute()> Public Use32 As Boolean = False

    <System.Xml.Serialization.XmlElement()> Public ExpressList As List(Of Integer)
    <System.Xml.Serialization.XmlElement()> Public Position32 As List(Of PicturePositionItem)
    <System.Xml.Serialization.XmlElement()> Public Position43 As List(Of PicturePositionItem)
    <System.Xml.Serialization.XmlElement()> Public Others As List(Of BikoPositionItem)

    <System.Xml.Serialization.XmlElement()> Public Rectanges As List(Of PrintRectanges)
    <System.Xml.Serialization.XmlElement()> Public Lines As List(Of PrintLine)
    <System.Xml.Serialization.XmlElement()> Public SaveOrder As List(Of Integer)
    ''' <summary>
    ''' Position is not saved, so only Position32 and Position43 survive a save and reload, and
    ''' Position starts as Nothing.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> Public Property Position As List(Of PicturePositionItem)

    <Xml.Serialization.XmlIgnore()> Public Property PDFPath As String
    <Xml.Serialization.XmlIgnore()> Public Property FileName As String
    <Xml.Serialization.XmlIgnore()> Public Property JpegName As String
    <Xml.Serialization.XmlIgnore()> Public ImageW As Integer
    <Xml.Serialization.XmlIgnore()> Public ImageH As Integer
    <Xml.Serialization.XmlIgnore()> Public Property PPXMLFile As String = ""

End Class

Public Class BikoPositionItem
    Public Sub New()
        Me.PageIndex = 0
    End Sub
    <System.Xml.Serialization.XmlElement()> Public Print As PictureRectange
    <System.Xml.Serialization.XmlAttribute()> Public StringFormat As String
    <System.Xml.Serialization.XmlAttribute()> Public FontFamily As String
    <System.Xml.Serialization.XmlAttribute()> Public FontSize As Integer
    <System.Xml.Serialization.XmlAttribute()> Public Color As String
    <System.Xml.Serialization.XmlAttribute()> Public Position As LayoutPosition
    <System.Xml.Serialization.XmlAttribute()> Public PageIndex As Integer
End Class

Public Class PicturePositionItem
    <System.Xml.Serialization.XmlElement()> Public WinXGA As PictureRectange
    <System.Xml.Serialization.XmlElement()> Public WinSXGA As PictureRectange
    ''' <summary>
    ''' Win is not serialized, so only WinXGA and WinSXGA are kept; ExpressIndex and Index are also
    ''' memory-only and read back as 0.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> Public Win As PictureRectange
    <System.Xml.Serialization.XmlElement()> Public Print As PictureRectange
    <System.Xml.Serialization.XmlElement()> Public Picture As PictureRectange
    <System.Xml.Serialization.XmlAttribute()> Public Position As LayoutPosition
    <System.Xml.Serialization.XmlIgnore()> Public ExpressIndex As Integer
    <System.Xml.Serialization.XmlIgnore()> Public Index As Integer
End Class
Public Class PictureRectange
    ''' <summary>
    ''' XmlSerializer needs this constructor, because declaring the one with arguments removes the
    ''' implicit parameterless one.
    ''' </summary>
    Public Sub New()
        Me.PageIndex = 0
    End Sub
    ''' <summary>
    ''' This writes the auto-property backing fields directly, so New PictureRectange(10, 20, 300,
    ''' 200) gives X 10, Y 20, W 300, H 200 and PageIndex 0.
    ''' </summary>
    Public Sub New(ByVal X As Integer, ByVal Y As Integer, ByVal W As Integer, ByVal H As Integer)
        Me.PageIndex = 0
        _X = X
        _Y = Y
        _W = W
        _H = H
    End Sub
    <System.Xml.Serialization.XmlAttribute()> Public Property X As Integer
    <System.Xml.Serialization.XmlAttribute()> Public Property Y As Integer
    <System.Xml.Serialization.XmlAttribute()> Public Property W As Integer
    <System.Xml.Serialization.XmlAttribute()> Public Property H As Integer
    <System.Xml.Serialization.XmlAttribute()> Public Property PageIndex As Integer
End Class
