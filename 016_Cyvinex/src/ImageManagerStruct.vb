' Defines an image record that XmlSerializer writes to and reads from XML, plus two enums used for
' its ExeID and ImageType fields. Enum fields are written by member name rather than by number.
' XmlFile is kept out of the XML.
Imports System.Xml.Serialization

Public Enum ExeIDEnum As Integer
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
    Quotation '見積入力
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
End Enum

Public Enum ImageTypeEnum As Integer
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
End Enum

Public Class ImageInfomation
    <XmlElement()> Public ID As String = ""
    <XmlElement()> Public ImageDate As Date
    <XmlElement()> Public ExeID As ExeIDEnum
    <XmlElement()> Public ImageType As ImageTypeEnum
    <XmlElement()> Public SourceFile As String = ""
    <XmlElement()> Public TW3DSourceDir As String = ""
    <XmlElement()> Public SeriesUID As String = ""
    <XmlElement()> Public StudyUID As String = ""
    <XmlElement()> Public Visible As Boolean = True
    <XmlElement()> Public D(90) As String
    <XmlElement()> Public SetInfomation(30) As String
    <XmlElement()> Public Biko As String = "" '追加(DI60用?)
    <XmlElement()> Public Fusen As List(Of String) '付箋
    ''' <summary>
    ''' StdVideo and KNo are written as XML attributes on the record's element rather than as child
    ''' elements.
    ''' </summary>
    <XmlAttribute()> Public StdVideo As Boolean = False
    <XmlAttribute()> Public KNo As String = ""
    <XmlElement()> Public PrintXMLFile As String = ""
    <XmlIgnore()> Public XmlFile As String = ""
    ''' <summary>
    ''' Sets every D entry, indices 0 to 90, to "0". Only SetInfomation indices 0 to 20 get an empty
    ''' string, so indices 21 to 30 stay Nothing.
    ''' </summary>
    Public Sub New()
        For i As Integer = 0 To 90
            D(i) = "0"
        Next
        For i As Integer = 0 To 20
            SetInfomation(i) = ""
        Next
    End Sub
End Class
