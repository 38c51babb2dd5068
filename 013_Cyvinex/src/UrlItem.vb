' Groups service addresses into one XML-serializable object, with each property as its own
' element. XmlSerializer builds it through the parameterless constructor, so any element missing
' from the input keeps its preset default.
Imports System.Xml.Serialization

Public Class UrlItem

    <XmlElement> _
    Public Property ServerHttpUrl As String = "http://server.example/tatsujinsvc/tatsujin.svc"

    <XmlElement> _
    Public Property ServerHttpsUrl As String = "https://server.example/tatsujinsvc/tatsujin.svc"

    <XmlElement> _
    Public Property MessageUrl As String = "http://www.vendor.example"

    ''' <summary>
    ''' These five properties share one default address, and each one changes only when its own
    ''' element is set.
    ''' </summary>
    <XmlElement> _
    Public Property RegistUrl As String = "https://server.example/ls/ls.svc"

    <XmlElement> _
    Public Property TatsujinUrl As String = "https://server.example/ls/ls.svc"

    <XmlElement> _
    Public Property ApodentUrl As String = "https://server.example/ls/ls.svc"

    <XmlElement> _
    Public Property DentalPassWebUrl As String = "https://server.example/ls/ls.svc"

    <XmlElement> _
    Public Property DentalPassApiUrl As String = "https://server.example/ls/ls.svc"

End Class
