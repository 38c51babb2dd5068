Imports System.Xml.Serialization

Public Class KokuItem

	<XmlAttribute>
	Public TantoIshi As String = ""
	<XmlAttribute>
	Public TantoEiseishi As String = ""
	<XmlAttribute>
	Public Kikan As String = ""
	<XmlElement>
	Public KNo As String = ""
	<XmlElement>
	Public Shinryobi As DateTime
	<XmlElement>
	Public Biko As String = ""
	<XmlElement>
	Public Syuso As String = ""
	<XmlElement>
	Public Other As List(Of Integer)
	<XmlElement>
	Public Main As Main()

	''' <summary>
	''' VB array bounds are upper bounds, so this makes 51 slots, 0 to 50, letting numbers 1 to 50
	''' index directly. Every slot starts as Nothing.
	''' </summary>
	Public Sub New()

		'1～50
		Main = New Main(50) {}

	End Sub


End Class
