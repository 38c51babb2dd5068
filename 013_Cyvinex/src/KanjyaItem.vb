''' <summary>
''' Two data classes that XmlSerializer can write and read. IINInfo holds string fields, stored as
''' child elements, and dates, flags and codes, stored as XML attributes. KanjyaItem holds
''' per-record fields: text, flags, a MonshinItem, a string list and an integer array. Its Clone
''' returns a copy that gets its own array, list and MonshinItem, so the copy can be edited without
''' touching the original.
''' </summary>
Public Class IINInfo
    Public Sub New()
    End Sub

    <Xml.Serialization.XmlElement()> Public Name As String = ""
    <Xml.Serialization.XmlElement()> Public ZIP As String = ""
    <Xml.Serialization.XmlElement()> Public J1 As String = ""
    <Xml.Serialization.XmlElement()> Public J2 As String = ""
    <Xml.Serialization.XmlElement()> Public TEL As String = ""
    <Xml.Serialization.XmlElement()> Public FAX As String = ""
    <Xml.Serialization.XmlElement()> Public Mail As String = ""
    <Xml.Serialization.XmlElement()> Public URL As String = ""
    <Xml.Serialization.XmlElement()> Public Other1 As String = ""
    <Xml.Serialization.XmlElement()> Public Other2 As String = ""

    <Xml.Serialization.XmlElement()> Public Zairyoten As String = ""
    <Xml.Serialization.XmlElement()> Public ZairyotenTantosya As String = ""
    <Xml.Serialization.XmlElement()> Public ZairyotenTEL As String = ""
    <Xml.Serialization.XmlElement()> Public InvoiceNo As String = ""

    ''' <summary>
    ''' Members marked XmlAttribute are written as attributes on the IINInfo element, not as child
    ''' elements. Assigning Nothing to a Date gives its default, the minimum Date value, not a null.
    ''' </summary>
    <Xml.Serialization.XmlAttribute()> Public YukoKigen As Date = Nothing
    <Xml.Serialization.XmlAttribute()> Public PID As String = ""
    <Xml.Serialization.XmlAttribute()> Public Trial As Boolean = False
    <Xml.Serialization.XmlAttribute()> Public GetsujiFlg As Boolean = False
    <Xml.Serialization.XmlAttribute()> Public LightFlg As Boolean = False
    <Xml.Serialization.XmlAttribute()> Public TvmCode As String = ""
    <Xml.Serialization.XmlAttribute()> Public KNCode As String = ""
    <Xml.Serialization.XmlAttribute()> Public KNYukoKigen As Date = Nothing
End Class

Public Class KanjyaItem
    Implements System.ICloneable
    ''' <summary>
    ''' XmlSerializer needs this public parameterless constructor to rebuild the object when
    ''' reading.
    ''' </summary>
    Public Sub New()

    End Sub
#Region "Property"
    <Xml.Serialization.XmlElement()> Public Property KaruteNo As String = ""
    ''' <summary>
    ''' XmlIgnore keeps this out of the XML. Nothing in this class sets it from KaruteNo, so callers
    ''' must keep the two in step themselves.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> Public Property KaruteNoLong As Long = 0
    <Xml.Serialization.XmlElement()> Public Property KanjyaMei As String = ""
    <Xml.Serialization.XmlElement()> Public Property Furigana As String = ""
    <Xml.Serialization.XmlElement()> Public Property NickName As String = ""

    ''' <summary>
    ''' Sex starts at 1, not 0, so a new record already has a non-zero value here.
    ''' </summary>
    <Xml.Serialization.XmlElement()> Public Property Sex As Integer = 1

    ''' <summary>
    ''' SexName has no initializer, so it is Nothing until set, and it is never saved to XML.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> Public Property SexName As String

    <Xml.Serialization.XmlElement()> Public Property ZIP As String = ""
    <Xml.Serialization.XmlElement()> Public Property J1 As String = ""
    <Xml.Serialization.XmlElement()> Public Property J2 As String = ""
    <Xml.Serialization.XmlElement()> Public Property J3 As String = ""
    <Xml.Serialization.XmlElement()> Public Property J4 As String = ""
    <Xml.Serialization.XmlElement()> Public Property TEL As String = ""
    <Xml.Serialization.XmlElement()> Public Property TEL2 As String = ""
    <Xml.Serialization.XmlElement()> Public Property Tanjyobi As Date = Nothing
    ''' <summary>
    ''' Nenrei is stored as its own value; nothing here works it out from Tanjyobi.
    ''' </summary>
    <Xml.Serialization.XmlElement()> Public Property Nenrei As Integer = 0
    <Xml.Serialization.XmlElement()> Public Property Mail As String = ""
    <Xml.Serialization.XmlElement()> Public Property SyokaisyaKarute As String = ""
    <Xml.Serialization.XmlElement()> Public Property Syokaisya As String = ""
    <Xml.Serialization.XmlElement()> Public Property TantoEiseishi As String = ""
    <Xml.Serialization.XmlElement()> Public Property TantoIshi As String = ""
    <Xml.Serialization.XmlElement()> Public Property Biko As String = ""
    <Xml.Serialization.XmlElement()> Public Property OldCode As Integer = 0
    <Xml.Serialization.XmlElement()> Public Property KoketsuatsuFlg As Boolean = False
    <Xml.Serialization.XmlElement()> Public Property ShinzoFlg As Boolean = False
    <Xml.Serialization.XmlElement()> Public Property TonyobyoFlg As Boolean = False
    <Xml.Serialization.XmlElement()> Public Property KitsuenFlg As Boolean = False
    <Xml.Serialization.XmlElement()> Public Property ZensokuFlg As Boolean = False
    <Xml.Serialization.XmlElement()> Public Property YotyuiyakuFlg As Boolean = False
    <Xml.Serialization.XmlElement()> Public Property KanzoFlg As Boolean = False
    <Xml.Serialization.XmlElement()> Public Property KotsuFlg As Boolean = False
    <Xml.Serialization.XmlElement()> Public Property Othershikan As String = ""
    <Xml.Serialization.XmlElement()> Public Property YotyuiyakuString As String = ""
    <Xml.Serialization.XmlElement()> Public Property UseNyushiFlg As Boolean = False
    <Xml.Serialization.XmlElement()> Public Property MyNo As String = ""
    <Xml.Serialization.XmlElement()> Public Property WebViewFlg As Boolean = False
    <Xml.Serialization.XmlElement()> Public Property KaruteNotReNewFlg As Boolean = False
    ''' <summary>
    ''' Monshin and KanjyaKbn have no initializer and start as Nothing. Clone checks both for
    ''' Nothing before copying.
    ''' </summary>
    <Xml.Serialization.XmlElement()> Public Property Monshin As MonshinItem
    <Xml.Serialization.XmlElement()> Public Property KanjyaKbn As List(Of String)

#End Region
    ''' <summary>
    ''' MemberwiseClone copies every field as it stands, so the array, list and Monshin reference
    ''' start out shared with the original. The steps below replace each of them, while strings and
    ''' value fields can safely stay as copied.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Dim C As KanjyaItem = CType(Me.MemberwiseClone, KanjyaItem)
        ' ReDim gives the copy a new 51-element array, indexes 0 to 50. The loop then reads
        ' indexes 0 to 50 of Me.Shishiki, so the original array must still have at least 51
        ' elements.
        ReDim C.Shishiki(50)
        For i As Integer = 0 To 50
            C.Shishiki(i) = Me.Shishiki(i)
        Next
        ' The copy always gets a list, even when the original's is Nothing. For example, cloning
        ' an item whose KanjyaKbn is Nothing gives a copy with an empty list.
        C.KanjyaKbn = New List(Of String)
        ' If Monshin is Nothing, the copy keeps the Nothing it got from MemberwiseClone.
        If Monshin IsNot Nothing Then
            C.Monshin = CType(Monshin.Clone, MonshinItem)
        End If
        If Me.KanjyaKbn IsNot Nothing Then
            For Each kbn As String In Me.KanjyaKbn
                C.KanjyaKbn.Add(kbn)
            Next
        End If

        Return C
    End Function

    ''' <summary>
    ''' Shishiki(50) declares 51 elements. It is left out of XML, while ShishikiSave is the string
    ''' field that does get serialized.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> Public Shishiki(50) As Integer
    <Xml.Serialization.XmlElement()> Public ShishikiSave As String
    ''' <summary>
    ''' PHantei has no initializer but still starts at 0, like PHantei1 and PHantei2. PHanteibi
    ''' starts at the minimum Date value.
    ''' </summary>
    <Xml.Serialization.XmlElement()> Public PHantei As Integer
    <Xml.Serialization.XmlElement()> Public PHantei1 As Integer = 0
    <Xml.Serialization.XmlElement()> Public PHantei2 As Integer = 0
    <Xml.Serialization.XmlElement()> Public PHanteibi As Date
End Class
