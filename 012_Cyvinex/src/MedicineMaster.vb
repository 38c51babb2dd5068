''' <summary>
''' Models a medicine list for XML storage. MedicineMaster holds the highest ID in use plus a list
''' of MedicineMasterItem entries, and each entry has an integer ID, dosage fields, and three remark
''' texts with their colours. Items is never created here, so it stays Nothing until the
''' deserializer or the caller assigns it.
''' </summary>
Public Class MedicineMasterItem
    ' 固有コード
    <Xml.Serialization.XmlAttribute()> Public ID As Integer = 0
    ' 名称
    <Xml.Serialization.XmlAttribute()> Public Property Meisyo As String = ""
    ' 区分
    <Xml.Serialization.XmlAttribute()> Public Kbn As MedicineKbnEnum
    ' 用法
    <Xml.Serialization.XmlAttribute()> Public Yoho As String = ""
    ' 用法回数
    <Xml.Serialization.XmlAttribute()> Public YohoKaisu As Integer = 0
    ' 容量
    <Xml.Serialization.XmlAttribute()> Public Yoryo As String = ""
    ' 容量単位
    <Xml.Serialization.XmlAttribute()> Public YoryoTani As String = ""
    ' 処方量
    <Xml.Serialization.XmlAttribute()> Public Syohoryo As Integer = 0
    ' 処方量単位
    <Xml.Serialization.XmlAttribute()> Public SyohoTani As String = ""
    ' レセプトコード
    <Xml.Serialization.XmlAttribute()> Public KaruteCode As String = ""
    ' 用量に演算を適用するフラグ
    <Xml.Serialization.XmlAttribute()> Public YoryoEnzanFlg As Boolean = False

    ' 備考欄1備考色
    <Xml.Serialization.XmlElement()> Public Biko1Color As String = ""
    ' 備考欄2備考色
    <Xml.Serialization.XmlElement()> Public Biko2Color As String = ""
    ' 備考欄3備考色
    <Xml.Serialization.XmlElement()> Public Biko3Color As String = ""

    ' 備考1
    <Xml.Serialization.XmlElement()> Public Biko1 As String = ""
    ' 備考2
    <Xml.Serialization.XmlElement()> Public Biko2 As String = ""
    ' 備考3
    <Xml.Serialization.XmlElement()> Public Biko3 As String = ""

    ''' <summary>
    ''' Empty constructor for XmlSerializer: strings start empty, numbers start at 0, and Kbn starts
    ''' at the enum's zero value.
    ''' </summary>
    Public Sub New()

    End Sub

End Class

''' <summary>
''' MaxID is not recomputed from Items here. For example, items with IDs 1, 2 and 5 need a MaxID of
''' at least 5 for the next ID, 6, to be unused.
''' </summary>
Public Class MedicineMaster

    ' 現在使用している固有コードの最大数
    <Xml.Serialization.XmlAttribute()> Public MaxID As Integer
    ' 固有コードに結び付いた名称リスト
    <Xml.Serialization.XmlElement()> Public Items As List(Of MedicineMasterItem)

    ''' <summary>
    ''' Items is left Nothing, so code that builds a new MedicineMaster must create the list before
    ''' adding to it.
    ''' </summary>
    Public Sub New()

    End Sub

End Class
