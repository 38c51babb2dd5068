#Region "Guide"
''' <summary>
''' Holds one template's settings. XmlSerializer writes every member as an attribute on a single
''' element. SortNo and MukoFlg have initializers, so when their attributes are missing they load as
''' 0 and False. Every other member keeps its type's default.
''' </summary>
Public Class KNTemplateItem
    ''' <summary>内部的なソート序列</summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property SortNo() As Integer = 0
    ''' <summary>外部的な名称</summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property Name() As String
    ''' <summary>
    ''' HasImage is stored on its own. Nothing in this class ties it to the ImageX through BaseH
    ''' values below, so the two can disagree in a saved file.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property HasImage() As Boolean
    ''' <summary>無効パラメーター</summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property ImageX() As Integer
    ''' <summary>無効パラメーター</summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property ImageY() As Integer
    ''' <summary>無効パラメーター</summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property ImageW() As Integer
    ''' <summary>無効パラメーター</summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property ImageH() As Integer
    ''' <summary>無効パラメーター</summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property BaseW() As Integer
    ''' <summary>無効パラメーター</summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property BaseH() As Integer
    ''' <summary>内部的な識別番号</summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property ID() As Integer
    ''' <summary>
    ''' KNItem has a member with the same name and type, but the two are separate properties, and
    ''' nothing here copies one into the other.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property FixSizeFlg() As Boolean
    ''' <summary>印刷サイズ</summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property PrintSIze() As KNPrintSizeEnum
    ''' <summary>無効</summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property MukoFlg() As Boolean = False
End Class

''' <summary>
''' Holds one saved item. Scalar settings are written as attributes. TextCollection and
''' ImageCollection are lists marked XmlElement, so they are written as repeated child elements with
''' no wrapping element. Neither list is created here, so both are Nothing on a newly constructed
''' KNItem until they are assigned or filled by deserialization.
''' </summary>
Public Class KNItem
    ''' <summary>
    ''' XmlIgnore keeps NewFlg out of the XML. It reads False after every load and only means
    ''' something within the running process.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()>
    Public Property NewFlg() As Boolean
    ''' <summary>番号</summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property No() As Integer
    ''' <summary>名称</summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property Name() As String
    ''' <summary>分類</summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property KbnName() As String
    ''' <summary>高さ</summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property Height() As Integer
    ''' <summary>幅</summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property Width() As Integer

    ''' <summary>1行目の行数</summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property Line1() As Integer
    ''' <summary>2行目の行数</summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property Line2() As Integer
    ''' <summary>3行目の行数</summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property Line3() As Integer

    ''' <summary>作成日</summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property Torokubi() As DateTime

    ''' <summary>文字列アイテムの配列</summary>
    <System.Xml.Serialization.XmlElementAttribute()>
    Public Property TextCollection() As Generic.List(Of KNTextItem)
    ''' <summary>画像アイテムの配列</summary>
    <System.Xml.Serialization.XmlElementAttribute()>
    Public Property ImageCollection() As Generic.List(Of KNImageItem)

    ''' <summary>固定サイズフラグ</summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property FixSizeFlg() As Boolean

    ''' <summary>背景画像パス</summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property BackImagePath() As String
    ''' <summary>背景画像位置</summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property BackImageX() As Integer
    ''' <summary>背景画像位置</summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property BackImageY() As Integer
    ''' <summary>背景画像サイズ</summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property BackImageW() As Integer
    ''' <summary>背景画像サイズ</summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property BackImageH() As Integer

    ''' <summary>印刷サイズ</summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property PrintSIze() As KNPrintSizeEnum
    ''' <summary>
    ''' PaperType and PrintSIze are enums written as attributes. XmlSerializer stores the enum
    ''' member's name, so renaming a member stops previously saved files from loading that value.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property PaperType() As KNPaperTypeEnum
End Class

''' <summary>
''' Holds one text block placed by X, Y, W and H as Doubles. Text, the colours, NoBorderFlg and
''' Shishiki are child elements, while the rest are attributes. Moving a member between the two
''' kinds changes the file layout, and older files would then no longer fill it.
''' </summary>
Public Class KNTextItem
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property X() As Double
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property Y() As Double
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property W() As Double
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property H() As Double
    <System.Xml.Serialization.XmlElementAttribute()>
    Public Property Text() As String
    ''' <summary>
    ''' SearchText is never saved, so after a load it is Nothing until other code sets it.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()>
    Public Property SearchText() As String
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property FontSize() As Integer
    <System.Xml.Serialization.XmlElementAttribute()>
    Public Property BorderColor() As String
    <System.Xml.Serialization.XmlElementAttribute()>
    Public Property PenColor() As String
    ''' <summary>
    ''' When this element is missing from a file, the initializer leaves the flag False.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute()>
    Public Property NoBorderFlg() As Boolean = False
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so a new instance can be read without a null
    ''' check until something assigns Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute()>
    Public Property Shishiki() As String = ""
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property LastWrite() As DateTime
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property Torokubi() As DateTime
    ''' <summary>
    ''' TimeStamp is a Boolean and is stored separately from the LastWrite and Torokubi DateTime
    ''' values. Nothing here links them.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property TimeStamp() As Boolean
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property Torokusya() As String
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property Koshinsya() As String
End Class

''' <summary>
''' Holds one placed image. Geometry and bookkeeping values are attributes, while ii and Shishiki
''' are child elements. The members of ImageInfomation decide how the nested ii element is laid out.
''' </summary>
Public Class KNImageItem
    ''' <summary>ImageInfomation</summary>
    <System.Xml.Serialization.XmlElementAttribute()>
    Public Property ii() As ImageInfomation

    ''' <summary>位置X</summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property X() As Double
    ''' <summary>位置Y</summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property Y() As Double
    ''' <summary>サイズW</summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property W() As Double
    ''' <summary>サイズH</summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property H() As Double

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property SoundFlg() As Boolean
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property LastWrite() As DateTime
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property Torokubi() As DateTime
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property Filename() As String
    ''' <summary>
    ''' RotateAngle is a plain Integer with no range enforced here, so any value, including a
    ''' negative one, round-trips unchanged.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property RotateAngle() As Integer
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property Torokusya() As String
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Property Koshinsya() As String

    ''' <summary>シルエットの指定</summary>
    <System.Xml.Serialization.XmlElementAttribute()>
    Public Property Shishiki() As String = ""

    ''' <summary>
    ''' XmlIgnore means only Shishiki survives a save and load, so ShishikiArray is Nothing after
    ''' loading. This class never derives one from the other, so callers must keep the two in step.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()>
    Public Property ShishikiArray() As Integer()
End Class

''' <summary>
''' Uses public fields instead of properties, which XmlSerializer handles the same way. KNo,
''' Kensabi, TantoIshi and PrintIndex are attributes and the rest are child elements. Every String
''' field starts as an empty string.
''' </summary>
Public Class OrthoItem
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public KNo As String = ""
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public Kensabi As DateTime
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public TantoIshi As String = ""
    ''' <summary>
    ''' Records without this attribute all load as 0, so ordering by it leaves ties that this class
    ''' does not break.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public PrintIndex As Integer = 0  'ハグルマ順

    <System.Xml.Serialization.XmlElementAttribute()>
    Public Stage As String = ""
    <System.Xml.Serialization.XmlElementAttribute()>
    Public Sochi As String = ""
    <System.Xml.Serialization.XmlElementAttribute()>
    Public Step1 As String = ""
    <System.Xml.Serialization.XmlElementAttribute()>
    Public Wire1 As String = ""
    <System.Xml.Serialization.XmlElementAttribute()>
    Public Step2 As String = ""
    <System.Xml.Serialization.XmlElementAttribute()>
    Public Wire2 As String = ""
    <System.Xml.Serialization.XmlElementAttribute()>
    Public Biko As String = ""

    ''' <summary>
    ''' The list has no initializer, so it is Nothing on a new instance. Each entry is written as
    ''' its own Chk element, with no wrapper around the group.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute()>
    Public Chk As Generic.List(Of OrthoClinicalItem)
    ''' <summary>
    ''' A single nested element, left Nothing when a file has no Diagnosis element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute()>
    Public Diagnosis As OrthoDiagnosisItem
    ''' <summary>
    ''' This is an ordinary String, so any markup it holds is escaped as text when saved rather than
    ''' nested as XML elements, and it comes back as the same string on load.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute()>
    Public PrintXML As String = ""
End Class
#End Region
