Imports System.Xml
Imports System.Xml.Serialization

''' <summary>
''' Root of an XML master. XmlElement on the list writes each entry as a repeated Items element with
''' no wrapping list element.
''' </summary>
Public Class KokuMaster
    <XmlElement()> Public Items As List(Of Cyvinex.Items)

End Class
''' <summary>
''' One master entry. The number and flag fields become attributes, and the four text fields become
''' child elements.
''' </summary>
Public Class Items
	<XmlAttribute()> Public ID As Integer
	<XmlAttribute()> Public SortNo As Integer
	<XmlAttribute()> Public Mode As Integer
	<XmlAttribute()> Public EasyMode As Boolean
	<XmlAttribute()> Public ByokiKbn As Integer
	<XmlAttribute()> Public TokuteiKbn As Integer
	<XmlAttribute()> Public Width As Integer
	<XmlAttribute()> Public Height As Integer
	<XmlAttribute()> Public ShikanFlg As Boolean
	<XmlAttribute()> Public ShidaiFlg As Boolean

	<XmlElement()> Public Color As String
	<XmlElement()> Public Meisyo As String
	<XmlElement()> Public Ryakumei As String
	<XmlElement()> Public Biko As String

End Class
