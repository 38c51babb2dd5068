Imports System.Xml.Serialization
''' <summary>
''' A flat record of integer fields, each written as an XML attribute. Fields that are never set
''' serialize as 0, because Integer defaults to zero.
''' </summary>
<XmlType()>
Public Class Main
	<XmlAttribute()> Public Mode As Integer
	<XmlAttribute()> Public C As Integer

	<XmlAttribute()> Public C1 As Integer
	<XmlAttribute()> Public C2 As Integer
	<XmlAttribute()> Public C3 As Integer
	<XmlAttribute()> Public C4 As Integer
	<XmlAttribute()> Public C5 As Integer

	<XmlAttribute()> Public I1 As Integer
	<XmlAttribute()> Public I2 As Integer
	<XmlAttribute()> Public I3 As Integer
	<XmlAttribute()> Public I4 As Integer
	<XmlAttribute()> Public I5 As Integer

	<XmlAttribute()> Public Pul As Integer
	<XmlAttribute()> Public Per As Integer
	<XmlAttribute()> Public WSD As Integer

	<XmlAttribute()> Public P As Integer
	<XmlAttribute()> Public Imp As Integer


End Class
