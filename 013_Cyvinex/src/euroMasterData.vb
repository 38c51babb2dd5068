Option Strict On
Imports System.Xml
Imports System.Xml.Serialization

''' <summary>
''' ユーロデータ
''' </summary>
Public Class EuroItem

    ''' <summary>
    ''' 患者コード
    ''' </summary>
    ''' <remarks></remarks>
    <XmlAttribute>
    Public KNo As String = ""

    ''' <summary>
    ''' 検査日
    ''' </summary>
    ''' <remarks></remarks>
    <XmlAttribute>
    Public Kensabi As Date

    ''' <summary>
    '''診断内容0-49 
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public ShindanSave As String = ""

    ''' <summary>
    '''歯備考　1-32（先頭にダミー項目をつくりインデックスと一致させる 
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public Biko As List(Of EuroSubItem)

    ''' <summary>
    '''総合所見 
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public TotalBiko As String = ""

    ''' <summary>
    ''' 写真画像
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public Picture As List(Of JobPicture)

    ''' <summary>
    ''' Not written to XML; 51 slots, index 0 to 50.
    ''' </summary>
    <XmlIgnore>
    Public Shindan(50) As Integer

    ''' <summary>
    ''' 医師名
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public TantoIshi As String = ""

    ''' <summary>
    ''' 衛生士名
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public TantoEiseishi As String = ""

    ''' <summary>
    ''' XmlSerializer needs this public parameterless constructor. Biko and Picture stay Nothing
    ''' until assigned or filled from XML.
    ''' </summary>
    Public Sub New()

    End Sub

End Class

''' <summary>
''' ユーロデータ 歯万国式番号ごと
''' </summary>
Public Class EuroSubItem

    ''' <summary>
    '''歯式区分 
    ''' </summary>
    ''' <remarks></remarks>
    <XmlAttribute>
    Public sNo As Integer = 0

    ''' <summary>
    '''備考 
    ''' </summary>
    ''' <remarks></remarks>
    <XmlElement>
    Public Biko As String = ""

    ''' <summary>
    ''' XmlSerializer needs this public parameterless constructor.
    ''' </summary>
    Public Sub New()

    End Sub

End Class
