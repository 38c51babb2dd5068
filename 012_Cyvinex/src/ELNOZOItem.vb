' Holds three XML-serialized sub-items and a NotCopy flag, and makes copies in which each sub-item
' is cloned separately rather than shared with the original.
Imports System.Xml.Serialization

Public Class ElnozoItem
    Implements ICloneable


    ''' <summary>
    ''' 主訴
    ''' </summary>
    <XmlElement()>
    Public Property Shisyu As ElnozoShisyuItem

    ''' <summary>
    ''' 所見
    ''' </summary>
    <XmlElement()>
    Public Property Koku As ElnozoKokuItem

    ''' <summary>
    ''' 質問項目
    ''' </summary>
    <XmlElement()>
    Public Property Shitsumon As ElnozoShitsumonItem

    ''' <summary>
    ''' Copys
    ''' </summary>

    <XmlAttribute()>
    Public Property NotCopy As Boolean = False


    Public Function Clone() As Object Implements ICloneable.Clone

        Dim tcln As ElnozoItem = MemberwiseClone()

        ' MemberwiseClone has already copied NotCopy and the sub-item references. Each sub-item
        ' that is not Nothing is then replaced by its own Clone result, so how deep the copy goes
        ' depends on those Clone methods. A Nothing sub-item stays Nothing.
        If Shisyu IsNot Nothing Then tcln.Shisyu = DirectCast(Shisyu.Clone(), ElnozoShisyuItem)
        If Koku IsNot Nothing Then tcln.Koku = DirectCast(Koku.Clone(), ElnozoKokuItem)
        If Shitsumon IsNot Nothing Then tcln.Shitsumon = DirectCast(Shitsumon.Clone(), ElnozoShitsumonItem)

        Return tcln

    End Function

End Class
