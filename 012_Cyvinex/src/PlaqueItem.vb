Imports System.Xml.Serialization

Public Class PlaqueItem

	''' <summary>
	''' XmlIgnore keeps both arrays out of the serialized XML, so their contents persist only
	''' through the string fields below.
	''' </summary>
	<XmlIgnore>
	Public Plaque(5, 50) As Integer
	<XmlIgnore>
	Public Kensashi(50) As Integer

	<XmlAttribute>
	Public KNo As String = ""
	<XmlAttribute>
	Public PMode As PlaqueModeEnum
	<XmlAttribute>
	Public Kensabi As DateTime

	'PLAQUE
	<XmlAttribute>
	Public AllCount As Integer = 0
	<XmlAttribute>
	Public CheckCount As Integer = 0
	<XmlAttribute>
	Public ToothCount As Integer = 0
	<XmlAttribute>
	Public Pcr As Integer = 0

	<XmlAttribute>
	Public StartTime As DateTime
	<XmlAttribute>
	Public EndTime As DateTime

	<XmlElement>
	Public TantoIshi As String = ""
	<XmlElement>
	Public TantoEiseishi As String = ""
	<XmlElement>
	Public NotGraphFlg As Boolean = False
	<XmlElement>
	Public Biko As String = ""
	<XmlElement>
	Public Shido As String = ""
	''' <summary>
	''' The upper bound is 5, giving six elements, one per row index of Plaque. Each element is
	''' Nothing until assigned.
	''' </summary>
	<XmlElement>
	Public PlaqueSave(5) As String
	<XmlElement>
	Public KensashiSave As String = ""

End Class
