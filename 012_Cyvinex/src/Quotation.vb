''' <summary>
''' Defines the XML shapes for priced entries, named sets of entries, and remark entries with
''' numeric bounds. A QuotationSetMaster lists its entries as QuotationSetMasterItem values that
''' carry only Meisyo and Kbn strings, not prices or object references.
''' </summary>
Public Class QuotationMasterItem

    ' 名称
    <Xml.Serialization.XmlAttribute()> Public Meisyo As String = ""
    ' 単価
    <Xml.Serialization.XmlAttribute()> Public Tanka As Single = 0
    ' 区分
    <Xml.Serialization.XmlAttribute()> Public Kbn As String = ""
    ' 色
    <Xml.Serialization.XmlAttribute()> Public Color As String = "#FFF"
    ' 備考
    <Xml.Serialization.XmlElement()> Public Biko As String = ""

    ''' <summary>
    ''' Empty constructor for XmlSerializer, so the field initializers set the defaults.
    ''' </summary>
    Public Sub New()

    End Sub

End Class

''' <summary>
''' Items stays Nothing until it is assigned, and XmlElement on the list writes each entry as a
''' repeated sibling element with no wrapper.
''' </summary>
Public Class QuotationSetMaster

    ' 名称
    <Xml.Serialization.XmlAttribute()> Public Meisyo As String = ""
    ' 項目リスト
    <Xml.Serialization.XmlElement()> Public Items As List(Of QuotationSetMasterItem)

    Public Sub New()

    End Sub

End Class

Public Class QuotationSetMasterItem

    ' 名称
    <Xml.Serialization.XmlAttribute()> Public Meisyo As String = ""
    ' 区分
    <Xml.Serialization.XmlAttribute()> Public Kbn As String = ""

    Public Sub New()

    End Sub

End Class

''' <summary>
''' Min and Max both default to 0, which gives a 0-to-0 range when the XML leaves them out.
''' </summary>
Public Class BikoMasterItem

    ' 名称
    <Xml.Serialization.XmlAttribute()> Public Meisyo As String = ""
    ' 備考値
    <Xml.Serialization.XmlElement()> Public Biko As String = ""
    ' 数値下限値
    <Xml.Serialization.XmlAttribute()> Public Min As Single = 0
    ' 数値上限値
    <Xml.Serialization.XmlAttribute()> Public Max As Single = 0
    ' 編集禁止フラグ
    <Xml.Serialization.XmlAttribute()> Public DFlg As Boolean = False

    ''' <summary>
    ''' Parameterless constructor required by XmlSerializer.
    ''' </summary>
    Public Sub New()

    End Sub

End Class
