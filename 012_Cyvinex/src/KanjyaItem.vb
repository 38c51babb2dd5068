Imports System.Xml.Serialization

''' <summary>
''' Patient record saved through XmlSerializer. Tanjyobi, Nenrei and OldCode are initialised from
''' Nothing, giving Date.MinValue and 0, so an unset birthday, age or old code is written as those
''' values rather than omitted.
''' </summary>
Public Class KanjyaItem
    Implements ICloneable

    ''' <summary>
    ''' カルテ番号
    ''' </summary>
    <XmlElement()>
    Public Property KaruteNo As String = ""
    ''' <summary>
    ''' カルテ番号long型
    ''' </summary>
    <XmlIgnore()>
    Public Property KaruteNoLong As Long

    ''' <summary>
    ''' 姓名
    ''' </summary>
    <XmlElement()>
    Public Property KanjyaMei As String = ""

    ''' <summary>
    ''' フリガナ
    ''' </summary>
    <XmlElement()>
    Public Property Furigana As String = ""

    ''' <summary>
    ''' ニックネーム
    ''' </summary>
    <XmlElement()>
    Public Property NickName As String = ""

    ''' <summary>
    ''' 1:M 2:W
    ''' </summary>
    <XmlElement()>
    Public Property Sex As Integer = 1 '1:M 2:W

    ''' <summary>
    ''' 性別名称
    ''' </summary>
    <XmlIgnore()>
    Public Property SexName As String

    ''' <summary>
    ''' 郵便番号
    ''' </summary>
    <XmlElement()>
    Public Property ZIP As String = ""

    ''' <summary>
    ''' 住所1
    ''' </summary>
    <XmlElement()>
    Public Property J1 As String = ""

    ''' <summary>
    ''' 住所2
    ''' </summary>
    <XmlElement()>
    Public Property J2 As String = ""

    ''' <summary>
    ''' 住所3
    ''' </summary>
    <XmlElement()>
    Public Property J3 As String = ""

    ''' <summary>
    ''' 住所4
    ''' </summary>
    <XmlElement()>
    Public Property J4 As String = ""

    ''' <summary>
    ''' 電話番号
    ''' </summary>
    <XmlElement()>
    Public Property TEL As String = ""

    ''' <summary>
    ''' 電話番号2
    ''' </summary>
    <XmlElement()>
    Public Property TEL2 As String = ""

    ''' <summary>
    ''' 誕生日
    ''' </summary>
    <XmlElement()>
    Public Property Tanjyobi As Date = Nothing

    ''' <summary>
    ''' 年齢
    ''' </summary>
    <XmlElement()>
    Public Property Nenrei As Integer = Nothing

    ''' <summary>
    ''' メールアドレス
    ''' </summary>
    <XmlElement()>
    Public Property Mail As String = ""

    ''' <summary>
    ''' 初診時カルテ番号
    ''' </summary>
    <XmlElement()>
    Public Property SyokaisyaKarute As String = ""

    ''' <summary>
    ''' 初診日
    ''' </summary>
    <XmlElement()>
    Public Property Syokaisya As String = ""

    ''' <summary>
    ''' 担当衛生士
    ''' </summary>
    <XmlElement()>
    Public Property TantoEiseishi As String = ""

    ''' <summary>
    ''' 担当医
    ''' </summary>
    <XmlElement()>
    Public Property TantoIshi As String = ""

    ''' <summary>
    ''' 備考
    ''' </summary>
    <XmlElement()>
    Public Property Biko As String = ""

    ''' <summary>
    ''' 旧コード
    ''' </summary>
    <XmlElement()>
    Public Property OldCode As Integer = Nothing

    ''' <summary>
    ''' 問診表 PageBack
    ''' </summary>
    <XmlElement()>
    Public Property KoketsuatsuFlg As Boolean = False
    ''' <summary>
    ''' 問診表 PageBack
    ''' </summary>
    <XmlElement()>
    Public Property ShinzoFlg As Boolean = False
    ''' <summary>
    ''' 問診表 PageBack
    ''' </summary>
    <XmlElement()>
    Public Property TonyobyoFlg As Boolean = False
    ''' <summary>
    ''' 問診表 PageBack
    ''' </summary>
    <XmlElement()>
    Public Property KitsuenFlg As Boolean = False
    ''' <summary>
    ''' 問診表 PageBack
    ''' </summary>
    <XmlElement()>
    Public Property ZensokuFlg As Boolean = False
    ''' <summary>
    ''' 問診表 PageBack
    ''' </summary>
    <XmlElement()>
    Public Property YotyuiyakuFlg As Boolean = False
    ''' <summary>
    ''' 問診表 PageBack
    ''' </summary>
    <XmlElement()>
    Public Property KanzoFlg As Boolean = False
    ''' <summary>
    ''' 問診表 PageBack
    ''' </summary>
    <XmlElement()>
    Public Property Othershikan As String = ""

    ''' <summary>
    ''' 問診表 PageBack
    ''' </summary>
    <XmlElement()>
    Public Property YotyuiyakuString As String = ""

    ''' <summary>
    ''' 乳歯ノーマルのマージン
    ''' </summary>
    <XmlElement()>
    Public Property UseNyushiFlg As Boolean = False

    ''' <summary>
    ''' マイナンバー
    ''' </summary>
    <XmlElement()>
    Public Property MyNo As String = ""

    ''' <summary>
    ''' Webメール送信用

    ''' </summary>
    <XmlElement()>
    Public Property WebViewFlg As Boolean = False

    ''' <summary>
    ''' カルテ番号切り替え番号
    ''' </summary>
    <XmlElement()>
    Public Property KaruteNotReNewFlg As Boolean = False

    ''' <summary>
    ''' 問診表
    ''' </summary>
    <XmlElement()>
    Public Property Monshin As MonshinItem

    <XmlElement()>
    Public Property Elnozo As ElnozoItem

    ''' <summary>
    ''' 患者区分
    ''' </summary>
    <XmlElement()>
    Public Property KanjyaKbn As List(Of String)

    ''' <summary>
    ''' Not serialized; ShishikiSave is the member stored in XML. Holds 51 entries, indices 0 to 50.
    ''' </summary>
    <XmlIgnore()>
    Public Shishiki(50) As Integer

    <XmlElement()>
    Public ShishikiSave As String

    ''' <summary>
    ''' MemberwiseClone alone would leave the copy sharing the Shishiki array, the KanjyaKbn list
    ''' and the Monshin and Elnozo objects with the original, so each is replaced below.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone

        Dim tcln As KanjyaItem = MemberwiseClone()
        ' Gives the copy its own 51-element array; without it, writes to the copy's Shishiki would
        ' change the original.
        ReDim tcln.Shishiki(50)

        ' Needs Me.Shishiki to hold at least 51 entries, or this loop throws
        ' IndexOutOfRangeException.
        For i As Integer = 0 To 50
            tcln.Shishiki(i) = Me.Shishiki(i)
        Next

        ' The copy always gets a list, empty when the original's KanjyaKbn is Nothing.
        tcln.KanjyaKbn = New List(Of String)

        ' A Nothing Monshin or Elnozo stays Nothing in the copy; otherwise how deep the copy
        ' goes depends on their own Clone.
        If Monshin IsNot Nothing Then tcln.Monshin = DirectCast(Monshin.Clone(), MonshinItem)
        If Elnozo IsNot Nothing Then tcln.Elnozo = DirectCast(Elnozo.Clone(), ElnozoItem)

        If KanjyaKbn IsNot Nothing Then
            For Each Kbn As String In KanjyaKbn
                tcln.KanjyaKbn.Add(Kbn)
            Next
        End If


        Return tcln

    End Function

End Class
