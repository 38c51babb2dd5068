Imports System.Xml
Imports System.Xml.Serialization

''' <summary>
''' Root holding a list that serializes as repeated Item elements. Each item keeps Meisyo and Mode
''' as attributes and its three strings as elements.
''' </summary>
Public Class PocketSokuteijyunInfo
    <XmlElement()> Public Item As List(Of Cyvinex.PocketSokuteijyunItem)

End Class
Public Class PocketSokuteijyunItem

	<XmlAttribute()> Public Meisyo As String = ""
	<XmlAttribute()> Public Mode As Integer = 0
	<XmlElement()> Public Mode1 As String = ""
	<XmlElement()> Public Mode4 As String = ""
	<XmlElement()> Public Mode6 As String = ""

End Class
