''' <summary>
''' Defines three XML record shapes: named categories with date and value flags, item names under a
''' category, and per-chart values. A HanyoData record points back to its category and item only
''' through the BunruiMeisyo and KomokuMeisyo strings, because none of these classes holds a numeric
''' key for them.
''' </summary>
Public Class HanyoBunrui
    ' 項目名称
    <Xml.Serialization.XmlAttribute()> Public Meisyo As String = ""
    ' 日付フラグ
    <Xml.Serialization.XmlAttribute()> Public DateFlg As Boolean = False
    ' 数値フラグ
    <Xml.Serialization.XmlAttribute()> Public ValueFlg As Boolean = False

    ''' <summary>
    ''' Left empty so XmlSerializer can create instances, while the field initializers supply the
    ''' defaults.
    ''' </summary>
    Public Sub New()

    End Sub

End Class

''' <summary>
''' Carries no numeric key, only the category and item name strings.
''' </summary>
Public Class HanyoKomoku
    ' 分類名
    <Xml.Serialization.XmlAttribute()> Public BunruiMeisyo As String = ""
    ' 項目名
    <Xml.Serialization.XmlAttribute()> Public KomokuMeisyo As String = ""

    Public Sub New()

    End Sub

End Class

''' <summary>
''' Value-type fields are always written, so an entry with no number still stores Value as 0.
''' </summary>
Public Class HanyoData
    ' カルテ番号
    <Xml.Serialization.XmlAttribute()> Public KaruteNo As String = ""
    ' 分類名
    <Xml.Serialization.XmlAttribute()> Public BunruiMeisyo As String = ""
    ' 項目名
    <Xml.Serialization.XmlAttribute()> Public KomokuMeisyo As String = ""
    ' 数値
    <Xml.Serialization.XmlAttribute()> Public Value As Double = 0
    ' 設定日
    <Xml.Serialization.XmlAttribute()> Public Seteibi As DateTime
    ''' <summary>
    ''' Stays 0 when the attribute is missing from the XML.
    ''' </summary>
    <Xml.Serialization.XmlAttribute()> Public OldID As Integer = 0
    ' 備考
    <Xml.Serialization.XmlElement()> Public Biko As String = ""

    Public Sub New()

    End Sub

End Class
