Imports System.Xml
Imports System.Xml.Serialization
''' <summary>OpenWide為のQRコードに含むData</summary>
<XmlRoot("QR")>
Public Class SyofuQR
    ''' <summary>QRの情報</summary>
    <XmlElement()>
    Public QRInfo As QRInfoItem
    ''' <summary>QRの種類</summary>
    <XmlElement>
    Public QRType As QRTypeItem
    ''' <summary>データ内容</summary>
    <XmlArray("Array"), XmlArrayItem("data", GetType(dataClass))>
    Public Items As ArrayList
    ''' <summary>
    ''' QRコードの情報
    ''' </summary>
    Public Class QRInfoItem
        ''' <summary>ソフト名</summary>
        <XmlElement()>
        Public SoftwareName As String
        ''' <summary>ベンダー名</summary>
        <XmlElement()>
        Public Manufacturer As String
        ''' <summary>ソフトのバージョン</summary>
        <XmlElement()>
        Public SoftwareVersion As String
        ''' <summary>作成日時</summary>
        <XmlElement()>
        Public DateTime As String
        ''' <summary>XMLバージョン</summary>
        <XmlElement()>
        Public XMLID As String
    End Class
    ''' <summary>
    ''' QRコードの種類
    ''' </summary>
    Public Class QRTypeItem
        ''' <summary>QRコードのバージョン</summary>
        <XmlElement()>
        Public Version As String
        ''' <summary>QRコードのエラーレベル</summary>
        <XmlElement()>
        Public Level As String
        ''' <summary>QRコードのサイズ</summary>
        <XmlElement()>
        Public Size As String
    End Class
    ''' <summary>
    ''' データ内容
    ''' </summary>
    Public Class dataClass
        ''' <summary>大きさ</summary>
        <XmlAttribute("length")>
        Public length As String
        ''' <summary>タイプ</summary>
        <XmlAttribute("type")>
        Public type As String
        ''' <summary>項目名</summary>
        <XmlElement()>
        Public label As String
        ''' <summary>内容</summary>
        <XmlElement()>
        Public value As String
    End Class
End Class
