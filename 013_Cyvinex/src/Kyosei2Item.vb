' A serializable record of one visit: picture file names, a treatment date and a note, each stored
' as an XML element.
Imports System.Xml.Serialization

''' <summary>矯正の項目</summary>
Public Class Kyosei2Item
    ''' <summary>画像ファイル名</summary>
    <XmlElement()>
    Public Picture As List(Of String)
    ''' <summary>診療日時</summary>
    <XmlElement()>
    Public Shinryobi As Date
    ''' <summary>備考</summary>
    <XmlElement()>
    Public Biko As String
    ''' <summary>
    ''' マスタデータ作成用
    ''' </summary>
    Public Sub New()
        ' Picture starts as an empty list, so callers can add file names without first checking
        ' for Nothing.
        Picture = New List(Of String)
    End Sub

End Class
