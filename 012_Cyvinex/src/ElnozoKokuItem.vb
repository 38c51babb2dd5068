''' <summary>
''' Strings have no default, so unset ones are Nothing and their attributes are left out; ph_value
''' is always written, so an unset value and a real 0 read back the same.
''' </summary>
Public Class ElnozoKokuItem
    Implements ICloneable

    '歯周病 >> 国際分類 >> PerioHyoka
    <Xml.Serialization.XmlAttribute()> Public Property PerioHyoka As String
    '口腔内状態 >> 国際分類 >> KogoHyoka
    <Xml.Serialization.XmlAttribute()> Public Property KogoHyoka As String
    '総合評価 >> 国際分類 >> SogoHyoka
    <Xml.Serialization.XmlAttribute()> Public Property SogoHyoka As String
    'その他 >> 他 >> is_caries
    <Xml.Serialization.XmlAttribute()> Public Property is_caries As Integer
    '歯科関係 >> 他 >> is_scaling
    <Xml.Serialization.XmlAttribute()> Public Property is_scaling As Integer
    '顎関節症 >> 他 >> is_temporo_mandibular_disorder
    <Xml.Serialization.XmlAttribute()> Public Property is_temporo_mandibular_disorder As Integer
    '歯周疾患 >> 他 >> is_periodontal_disease
    <Xml.Serialization.XmlAttribute()> Public Property is_periodontal_disease As Integer
    'その他歯科受診指示 >> 他 >> is_other_instructions_of_doctor
    <Xml.Serialization.XmlAttribute()> Public Property is_other_instructions_of_doctor As Integer
    '機能 >> ph_value
    <Xml.Serialization.XmlAttribute()> Public Property ph_value As Double
    '記載 >> note
    <Xml.Serialization.XmlAttribute()> Public Property note As String

    Public Function Clone() As Object Implements ICloneable.Clone

        ' A shallow copy is enough while every member is a value type or an immutable String; a
        ' reference-type member would be shared with the original.
        Dim c As ElnozoKokuItem = DirectCast(MemberwiseClone(), ElnozoKokuItem)
        Return c

    End Function

    Public Sub New()

    End Sub

End Class
