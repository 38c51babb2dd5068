Imports System.Xml.Serialization
''' <summary>
''' A per-exam record for one patient. Only the fields not marked XmlIgnore reach the XML file.
''' </summary>
Public Class PocketItem
    <XmlElement()> Public Property Elnozo As ElnozoItem

    ''' <summary>
    ''' Grids sized New Integer(6, 50) have 7 rows (0 to 6) and 51 columns (0 to 50). Because they
    ''' are XmlIgnore, they exist only in memory.
    ''' </summary>
    <XmlIgnore()> Public Pocket As Integer(,) = New Integer(6, 50) {}

    <XmlIgnore()> Public Syuketsu As Integer(,) = New Integer(6, 50) {}
    <XmlIgnore()> Public Haino As Integer(,) = New Integer(6, 50) {}
    <XmlIgnore()> Public Furcation As Integer(,) = New Integer(6, 50) {}
    <XmlIgnore()> Public GBI(,) As Integer = New Integer(6, 50) {}

    ''' <summary>
    ''' One-dimensional arrays declared with (50) hold 51 values, and they are not serialized
    ''' either.
    ''' </summary>
    <XmlIgnore()> Public Taisyuku(50) As Integer
    <XmlIgnore()> Public Doyo(50) As Integer
    <XmlIgnore()> Public Fuchaku(50) As Integer
    <XmlIgnore()> Public AL As Integer(,) = New Integer(6, 50) {}
    <XmlIgnore()> Public Kensashi(50) As Integer
    <XmlIgnore()> Public Implant(50) As Integer

    ''' <summary>
    ''' NewFlg is never persisted, so a deserialized record always starts with False.
    ''' </summary>
    <XmlIgnore()> Public NewFlg As Boolean = False

    <XmlAttribute()> Public KNo As String = "" '患者ナンバー
    <XmlAttribute()> Public PMode As PocketModeEnum '計測モード
    <XmlAttribute()> Public BMode As PocketBloodModeEnum '出血モード
    <XmlAttribute()> Public OnlyB As Boolean = False '全部２の場合
    <XmlAttribute()> Public BOP As Integer = 0 'BOP
    <XmlAttribute()> Public PI4 As Integer = 0 ''PI(4mm)
    <XmlAttribute()> Public PI6 As Integer = 0 ''PI(6mm)
    <XmlAttribute()> Public PISA As Double = 0 ''PISA
    <XmlAttribute()> Public Count4 As Integer = 0 ''総部位数(4mm)
    <XmlAttribute()> Public Count6 As Integer = 0 ''総部位数(6mm)
    <XmlAttribute()> Public Countb As Integer = 0 ''出血部位数
    <XmlAttribute()> Public PDAve As Single = 0 ''PD Average
    <XmlAttribute()> Public AllCount As Integer = 0
    <XmlAttribute()> Public ToothCount As Integer = 0 'Tooth Count

    ''' <summary>
    ''' Written as an XML dateTime attribute. If it is never set, its value is DateTime.MinValue.
    ''' </summary>
    <XmlAttribute()> Public Kensabi As DateTime '作成日

    ''' <summary>
    ''' Each of these arrays has 7 entries, matching the 7 rows of the ignored grids. They serialize
    ''' as repeated elements without a wrapper.
    ''' </summary>
    <XmlElement()> Public PocketSave As String() = New String(6) {}
    <XmlElement()> Public SyuketsuSave As String() = New String(6) {}
    <XmlElement()> Public GBISave As String() = New String(6) {}
    <XmlElement()> Public HainoSave As String() = New String(6) {}
    <XmlElement()> Public FurcationSave As String() = New String(6) {}
    ''' <summary>
    ''' FuchakuSave and ImplantSave start as Nothing, unlike the other single strings, which start
    ''' as "". A Nothing string is left out of the XML.
    ''' </summary>
    <XmlElement()> Public FuchakuSave As String
    <XmlElement()> Public AlSave As String() = New String(6) {}
    <XmlElement()> Public ImplantSave As String
    <XmlElement()> Public DoyoSave As String = ""
    <XmlElement()> Public TaisyukuSave As String = ""
    <XmlElement()> Public KensashiSave As String = ""

	<XmlElement()> Public TantoIshi As String = "" '担当医師名
	<XmlElement()> Public TantoEiseishi As String = "" '担当衛生師名

    <XmlElement()> Public Biko As String = ""
End Class
