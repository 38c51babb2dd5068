' Describes one image record for XML serialization. It holds identifiers, source paths, display
' and thumbnail settings, the fixed-size arrays D and SetInfomation, and sticky-note strings. The
' sort keys and XmlFile are XmlIgnore, so they exist only in memory.
Imports System.Xml.Serialization

' <summary>
' 画像情報
' </summary>
Public Class ImageInfomation

    <XmlElement()>
    Public ID As String = ""
    <XmlElement()>
    Public ImageDate As DateTime
    <XmlElement()>
    Public ExeID As ExeIDEnum
    <XmlElement()>
    Public ImageType As ImageTypeEnum
    <XmlElement()>
    Public PDFType As PDFTypeEnum
    <XmlElement()>
    Public SourceFile As String = ""
    <XmlElement()>
    Public TW3DSourceDir As String = ""
    <XmlElement()>
    Public SeriesUID As String = ""
    <XmlElement()>
    Public StudyUID As String = ""
    <XmlElement()>
    Public StlKbn As Integer = 0
    <XmlElement()>
    Public Visible As Boolean = True

    ''' <summary>
    ''' The upper bound is 90, so the array has 91 slots. XmlElement on an array writes each slot as
    ''' its own repeated D element.
    ''' </summary>
    <XmlElement()>
    Public D(90) As String
    <XmlElement()>
    Public SetInfomation(30) As String
    <XmlElement()>
    Public Biko As String = ""
    ''' <summary>
    ''' The constructor does not create this list, so it stays Nothing until it is assigned or
    ''' deserialized.
    ''' </summary>
    <XmlElement()>
    Public Fusen As List(Of String)

    <XmlAttribute()>
    Public ThumWidth As Integer = 0
    <XmlAttribute()>
    Public ThumHeight As Integer = 0
    <XmlAttribute()>
    Public RotateAngle As Integer = 0

    <XmlIgnore()>
    Public SortKey As String = ""

    <XmlIgnore()>
    Public SortKey2 As String = ""

    <XmlAttribute()>
    Public StdVideo As Boolean = False

    <XmlAttribute()>
    Public KNo As String = ""

    <XmlElement()>
    Public PrintXMLFile As String = ""


    <XmlElement()>
    Public RelativeXMLFileName As String = ""

    <XmlIgnore()>
    Public XmlFile As String = ""

    ''' <summary>
    ''' Every D slot, indices 0 to 90, starts as "0". Only SetInfomation indices 0 to 20 are set to
    ''' an empty string, so indices 21 to 30 stay Nothing.
    ''' </summary>
    Sub New()
        For i As Integer = 0 To 90
            D(i) = "0"
        Next
        For i As Integer = 0 To 20
            SetInfomation(i) = ""
        Next
    End Sub
End Class
