Imports System.Xml.Serialization
''' <summary>プラークの内容</summary>
Public Class PlaqueItem
#Region "Properties"
    ''' <summary>プラークの状態</summary>
    <XmlIgnore()>
    Public Plaque(5, 50) As Integer
    ''' <summary>検査歯のデータ</summary>
    <XmlIgnore()>
    Public Kensashi(50) As Integer
    ''' <summary>患者固有番号</summary>
    <XmlAttribute()>
    Public KNo As String = ""
    ''' <summary>プラークのモード</summary>
    <XmlAttribute()>
    Public PMode As PlaqueModeEnum
    ''' <summary>検査日</summary>
    <XmlAttribute()>
    Public Kensabi As Date
    ''' <summary>全体の数</summary>
    <XmlAttribute()>
    Public AllCount As Integer = 0
    ''' <summary>チェック数</summary>
    <XmlAttribute()>
    Public CheckCount As Integer = 0
    ''' <summary>歯数</summary>
    <XmlAttribute()>
    Public ToothCount As Integer = 0
    ''' <summary>プラークの割合</summary>
    <XmlAttribute()>
    Public Pcr As Integer = 0
    ''' <summary>検診日開始時間</summary>
    <XmlAttribute()>
    Public StartTime As Date
    ''' <summary>検診日終了時間</summary>
    <XmlAttribute()>
    Public EndTime As Date
    ''' <summary>プラークの担当医師</summary>
    <XmlElement()>
    Public TantoIshi As String = ""
    ''' <summary>プラークの担当衛生士</summary>
    <XmlElement()>
    Public TantoEiseishi As String = ""
    ''' <summary>グラフ表示中のカスタムグラフ線を表示しない場合にTrue</summary>
    <XmlElement()>
    Public NotGraphFlg As Boolean = False
    ''' <summary>備考</summary>
    <XmlElement()>
    Public Biko As String = ""
    ''' <summary>指導内容</summary>
    <XmlElement()>
    Public Shido As String = ""
#End Region
#Region "面分け関連"
    ''' <summary>現在のプラークを保持する</summary>
    <XmlElement()>
    Public PlaqueSave(5) As String
    ''' <summary>現在の検査歯を保持する</summary>
    <XmlElement()>
    Public KensashiSave As String = ""
#End Region
#Region "新判定"
    ''' <summary>新判定の歯肉部分</summary>
    <XmlElement()>
    Public ShikanBurashi As String
#End Region
End Class
