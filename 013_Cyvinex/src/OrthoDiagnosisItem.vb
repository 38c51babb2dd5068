' Two serializable data classes with no behaviour. OrthoDiagnosisItem stores its text fields and
' flags as XML elements. OrthoClinicalItem stores one integer key and one flag as XML attributes.
' It has an empty constructor, which XmlSerializer needs, and a second constructor for building an
' item in code.
Imports System.Xml.Serialization

''' <summary>矯正の診断の項目</summary>
Public Class OrthoDiagnosisItem
    ''' <summary>症状</summary>
    <XmlElement()>
    Public Gensyo As String
    ''' <summary>原因</summary>
    <XmlElement()>
    Public Genin As String
    ''' <summary>治療</summary>
    <XmlElement()>
    Public Chiryo As String
    ''' <summary>外科</summary>
    <XmlElement()>
    Public Geka As Boolean
    ''' <summary>矯正</summary>
    <XmlElement()>
    Public Kyosei As Boolean
    ''' <summary>治療期間の目安</summary>
    <XmlElement()>
    Public Kikan As String
    ''' <summary>障害</summary>
    <XmlElement()>
    Public Syogai As Boolean
End Class
''' <summary>矯正の他医治療中</summary>
Public Class OrthoClinicalItem
    ''' <summary>現在受けている歯科治療の状態の種別</summary>
    <XmlAttribute()>
    Public Property Key As Integer
    ''' <summary>その問診にチェックがあるかどうか</summary>
    <XmlAttribute()>
    Public Property Value As Boolean
    ''' <summary>
    ''' デフォルトコンストラクタ
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' 内容を指定
    ''' </summary>
    ''' <param name="K"></param>
    ''' <param name="V"></param>
    Public Sub New(K As Integer, V As Boolean)
        ' This writes the hidden backing fields of the auto-properties directly, which gives the
        ' same result as going through the Key and Value setters.
        _Key = K
        ' Together with the line above, an item built with New(3, True) serializes with Key="3"
        ' and Value="true" as attributes.
        _Value = V
    End Sub
End Class
