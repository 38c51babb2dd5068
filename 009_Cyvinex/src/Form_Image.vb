' Holds the XML-serializable description of one stored image or document, with enums classifying
' the program it came from, its image kind and its PDF kind. XmlSerializer reads and writes the
' public fields, and the fields marked XmlIgnore exist only at run time.
Imports System.Drawing.Imaging
Imports System.Xml.Serialization

Public Class ImageInfomation
    <XmlElement()> Public ID As String = ""

    <XmlElement()> Public ImageDate As Date
    <XmlElement()> Public ExeID As ExeIDEnum
    <XmlElement()> Public ImageType As ImageTypeEnum
    <XmlElement()> Public PDFType As PDFTypeEnum

    <XmlElement()> Public SourceFile As String = ""
    <XmlElement()> Public TW3DSourceDir As String = ""

    <XmlElement()> Public SeriesUID As String = ""
    <XmlElement()> Public StudyUID As String = ""

    <XmlElement()> Public StlKbn As Integer = 0
    <XmlElement()> Public Visible As Boolean = True
	''' <summary>
	''' Array of 91 entries, indices 0 to 90, each set to "0" by the constructor.
	''' </summary>
	<XmlElement()> Public D(90) As String
	''' <summary>
	''' The constructor sets only indices 0 to 20 to empty strings, so indices 21 to 30 start as
	''' Nothing.
	''' </summary>
	<XmlElement()> Public SetInfomation(30) As String
    <XmlElement()> Public Biko As String = ""
	''' <summary>
	''' Not created by the constructor, so it is Nothing until assigned or read from XML.
	''' </summary>
	<XmlElement()> Public Fusen As List(Of String)


    ''' <summary>
    ''' サムネイル表示のリスト用
    ''' </summary>
    ''' <remarks></remarks>
    <XmlAttribute()> Public ThumWidth As Integer = 0
    <XmlAttribute()> Public ThumHeight As Integer = 0
    <XmlIgnore()> Public SortKey As String = ""
    <XmlIgnore()> Public SortKey2 As String = ""


    

    <XmlAttribute()> Public StdVideo As Boolean = False
	<XmlAttribute()> Public KNo As String = "" 'XERA用カスタム患者ID

    <XmlElement()> Public PrintXMLFile As String = ""
    <XmlElement()> Public RelativeXMLFileName As String = ""
    <XmlIgnore()> Public XmlFile As String = ""

    Public Sub New()
        For i As Integer = 0 To 90
            D(i) = "0"
        Next
        For j As Integer = 0 To 20
            SetInfomation(j) = ""
        Next
    End Sub

End Class

''' <summary>
''' XmlSerializer stores enum values by member name, so renaming a member makes that value in
''' existing XML files unreadable.
''' </summary>
Public Enum ExeIDEnum
	TW
	TW3D
	TatsujinPlus
	DBSWin
    Cliniview
    Xera
    Xera3D
    FineCube
    Plaque
    Pocket
    Picture
    Quotation
    SetPicture
    Other
    iVIEW
    NAOMI
    PDF
	Video
    VideoOld
    VideoOther
    KokuJyoho
    RC
    Diagnodent
    EuroPerio
    Sirona
    Asahi
    GC
    Kavo
    QRware
    XeraOne
    VideoMP4
    VideoMILKIN
    VideoShikon
    VistaSoft
    SURGEONE
    InformDocument
    ProfitMyPage
    OD01V1
    MEDIT
    JMM
    iCAT
    RayScan
	Osada
	XOther
End Enum

Public Enum ImageTypeEnum
	Panorama
	Cephalo
    CT
    Dental
    IntraOral
	Clinical
	SetPicture
	Other
	FMS
	Video
	Face
	Cadcam
	OCT
	STL
End Enum

Public Enum PDFTypeEnum
	Old
	Quotation
	Medicine
    KokuJyoho
    Plaque
	Pocket
	Other
End Enum
