Imports System.Xml
Imports System.Xml.Serialization

''' <summary>
''' Every field is written as an attribute of the item element.
''' </summary>
Public Class TantosyaItem

	<XmlAttribute()> Public Meisyo As String
	<XmlAttribute()> Public Kbn As TantosyaEnum
	<XmlAttribute()> Public Muko As Boolean

End Class
