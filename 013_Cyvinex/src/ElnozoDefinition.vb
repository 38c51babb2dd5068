Imports System.Xml
Imports System.Xml.Serialization
Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Blob
Imports Microsoft.WindowsAzure.Storage.Table

''' <summary>
''' ファイルのMD5を保持するAzureのテーブルエンティティ
''' </summary>
Public Class FileEntity
    Inherits Microsoft.WindowsAzure.Storage.Table.TableEntity
    ''' <summary>
    ''' The storage library stores public read-write properties as table columns. Renaming one
    ''' changes its column name, and existing rows then no longer fill it.
    ''' </summary>
    Public Property MD5 As String
    Public Property FirstUpDate As DateTime
    Public Property LastUpDate As DateTime
    Public Property Purge As Boolean = False

    ''' <summary>
    ''' The file name becomes the RowKey and the chart number the PartitionKey, so there is one
    ''' entity per file name within a chart. Azure keys may not contain '/', '\', '#', '?' or
    ''' control characters.
    ''' </summary>
    Public Sub New(ByVal fname As String, ByVal MD5String As String, ByVal KaruteNo As String)
        MyBase.New()
        Me.MD5 = MD5String
        Me.RowKey = fname
        Me.PartitionKey = KaruteNo
        ' Today has its time part at midnight, so both dates record only the day. A new entity
        ' always starts with equal first and last upload dates.
        Me.FirstUpDate = Today
        Me.LastUpDate = Today
    End Sub

    ''' <summary>
    ''' Table storage needs a public parameterless constructor to rebuild entities on read. Here
    ''' both dates stay at DateTime.MinValue until they are set.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.Purge = False
    End Sub

End Class

''' <summary>
''' Root record for XmlSerializer. Property names become element and attribute names, so renaming
''' one stops saved XML from loading into it. A section that is Nothing is written as no element at
''' all.
''' </summary>
Public Class ElnozoItem
    Implements ICloneable

    <XmlElement>
    Public Property Shisyu As ElnozoShisyuItem

    <XmlElement>
    Public Property Koku As ElnozoKokuItem

    <XmlElement>
    Public Property Shitsumon As ElnozoShitsumonItem

    ''' <summary>
    ''' Vera20で取り込んだ場合コピーしない
    ''' </summary>
    <XmlAttribute>
    Public Property NotCopy As Boolean = False

    ''' <summary>
    ''' Deep copy: MemberwiseClone copies NotCopy and the three section references, then each
    ''' section that is not Nothing is replaced by its own clone, so edits to the copy never reach
    ''' the original. A section that is Nothing stays Nothing in the copy.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        ' Assigning the Object result of MemberwiseClone without a cast compiles only with Option
        ' Strict Off. The same holds for the section Clone calls below.
        Dim item As ElnozoItem = Me.MemberwiseClone
        If Me.Shisyu IsNot Nothing Then item.Shisyu = Me.Shisyu.Clone
        If Me.Koku IsNot Nothing Then item.Koku = Me.Koku.Clone
        If Me.Shitsumon IsNot Nothing Then item.Shitsumon = Me.Shitsumon.Clone

        Return item
    End Function


End Class

''' <summary>
''' 患者調査票
''' </summary>
Public Class ElnozoShitsumonItem
    Implements ICloneable

    ''' <summary>
    ''' 過去に受診 1あり
    ''' </summary>
    <XmlAttribute>
    Public Property Shitsumon1 As Integer

    ''' <summary>
    ''' 相談項目 1受診の必要があるか
    ''' </summary>
    <XmlAttribute>
    Public Property Sodan1 As Integer

    ''' <summary>
    ''' 相談項目 2保健・栄養指導の必要があるか
    ''' </summary>
    <XmlAttribute>
    Public Property Sodan2 As Integer

    ''' <summary>
    ''' 相談項目      3治療に伴う不安
    ''' </summary>
    <XmlAttribute>
    Public Property Sodan3 As Integer

    ''' <summary>
    ''' 相談項目 4受診する歯科ドクター
    ''' </summary>
    <XmlAttribute>
    Public Property Sodan4 As Integer

    ''' <summary>
    ''' 相談項目 5緊急な歯科受診
    ''' </summary>
    <XmlAttribute>
    Public Property Sodan5 As Integer

    ''' <summary>
    ''' 相談項目 6-2その他の病気
    ''' </summary>
    <XmlAttribute>
    Public Property Sodan6 As Integer

    ''' <summary>
    ''' 相談項目 7
    ''' </summary>
    <XmlAttribute>
    Public Property Sodan7 As Integer

    ''' <summary>
    ''' 相談項目 1はい なら7-2の内容を出力
    ''' </summary>
    <XmlAttribute>
    Public Property Sodan8 As Integer

    ''' <summary>
    ''' 相談項目 7-2の内容（テキスト）
    ''' 上記出力文字列
    ''' </summary>
    <XmlElement>
    Public Property Sodan8Other As String

    ''' <summary>
    ''' 病気の箇所 1右上
    ''' </summary>
    <XmlAttribute>
    Public Property Byoki1 As Integer

    ''' <summary>
    ''' 病気の箇所 2左上
    ''' </summary>
    <XmlAttribute>
    Public Property Byoki2 As Integer

    ''' <summary>
    ''' 病気の箇所 3右下
    ''' </summary>
    <XmlAttribute>
    Public Property Byoki3 As Integer

    ''' <summary>
    ''' 病気の箇所 4左下
    ''' </summary>
    <XmlAttribute>
    Public Property Byoki4 As Integer

    ''' <summary>
    ''' 病気の箇所 5上顎
    ''' </summary>
    <XmlAttribute>
    Public Property Byoki5 As Integer

    ''' <summary>
    ''' 病気の箇所 6下顎
    ''' </summary>
    <XmlAttribute>
    Public Property Byoki6 As Integer

    ''' <summary>
    ''' 病気の箇所 8頬粘膜の前
    ''' </summary>
    <XmlAttribute>
    Public Property Byoki7 As Integer

    ''' <summary>
    ''' 病気の箇所 8-2歯科治療の妨げになっている痛
    ''' </summary>
    <XmlAttribute>
    Public Property Byoki8 As Integer

    ''' <summary>
    ''' 病気の箇所 8-2歯科治療の妨げになっている痛 その他テキスト
    ''' </summary>
    <XmlElement>
    Public Property Byoki8Other As String

    ''' <summary>
    ''' 病気の箇所 9歯科に関連する生活の妨げになっている痛み
    ''' </summary>
    <XmlAttribute>
    Public Property Byoki9 As Integer

    ''' <summary>
    ''' 病気の箇所 9歯科に関連する生活の妨げになっている痛み その他テキスト
    ''' </summary>
    <XmlElement>
    Public Property Byoki9Other As String

    ''' <summary>
    ''' 病気の箇所 10治療ステージの変更
    ''' </summary>
    <XmlAttribute>
    Public Property Byoki10 As Integer

    ''' <summary>
    ''' 病気の箇所 11腫瘍、先天異常や口腔機能の欠如の疑いの診断の確定
    ''' </summary>
    <XmlAttribute>
    Public Property Byoki11 As Integer

    ''' <summary>
    ''' 喫煙 1現在、喫煙中
    ''' </summary>
    <XmlAttribute>
    Public Property Kitsuen As Integer

    ''' <summary>
    ''' 喫煙 2毎日  本
    ''' </summary>
    <XmlAttribute>
    Public Property KitsuenHonsu As Integer

    ''' <summary>
    ''' 喫煙 3期間 年間
    ''' </summary>
    <XmlAttribute>
    Public Property KitsuenYear As Integer

    ''' <summary>
    ''' 5平成26年に実施した特定健康診査または後期高齢者の健康診査の結果
    ''' 健康診査の内容 未受診 3なし
    ''' </summary>
    <XmlAttribute>
    Public Property Shitsumon5 As Integer

    ''' <summary>
    ''' 6つの質問 1はい
    ''' </summary>
    <XmlAttribute>
    Public Property Shitsumon6 As Integer

    ''' <summary>
    ''' 6つの質問 3 １.噛んで食べる時
    ''' </summary>
    <XmlAttribute>
    Public Property Shitsumon6m As Integer

    ''' <summary>
    ''' 6つの質問 3 ２.飲み込む時
    ''' </summary>
    <XmlAttribute>
    Public Property Shitsumon6d As Integer

    ''' <summary>
    ''' 6つの質問 3 ３.どちらでもない
    ''' </summary>
    <XmlAttribute>
    Public Property Shitsumon6e As Integer

    ''' <summary>
    ''' 7心配しているか 1はい
    ''' </summary>
    <XmlAttribute>
    Public Property Shitsumon7 As Integer

    ''' <summary>
    ''' 8配慮が必要なこと 1はい
    ''' </summary>
    <XmlAttribute>
    Public Property Shitsumon8 As Integer

    ''' <summary>
    ''' 9家族等同行したいか
    ''' </summary>
    <XmlAttribute>
    Public Property Shitsumon9 As Integer

#Region " ICloneable の実装 "

    ''' <summary>
    ''' A shallow copy is a full copy here because every member is an Integer or an immutable
    ''' String. A member of a mutable reference type would have to be cloned explicitly.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim item As ElnozoShitsumonItem = Me.MemberwiseClone

        Return item
    End Function


#End Region 'ICloneable の実装


End Class


''' <summary>
''' 初診時課題
''' </summary>
Public Class ElnozoShisyuItem
    Implements ICloneable

    '■診察の流れ
    ''' <summary>
    ''' 再初診 3予約なし
    ''' </summary>
    <XmlAttribute>
    Public Property Hyoka1 As Integer

    ''' <summary>
    ''' 主訴等聴取 1あり
    ''' </summary>
    <XmlAttribute>
    Public Property Hyoka2 As Integer

    ''' <summary>
    ''' 質問票 3その他
    ''' </summary>
    <XmlAttribute>
    Public Property Hyoka3 As Integer

    ''' <summary>
    ''' 時間経過 30分以上
    ''' </summary>
    <XmlAttribute>
    Public Property Hyoka4 As Integer

    ''' <summary>
    ''' 治療方針の決定
    ''' </summary>
    <XmlAttribute>
    Public Property Hyoka5 As Integer

    ''' <summary>
    ''' 理由
    ''' </summary>
    <XmlElement>
    Public Property Hyoka3Other As String

    ''' <summary>
    ''' 時間経過の理由
    ''' </summary>
    <XmlElement>
    Public Property Hyoka4Other As String

    '■診察の流れ
    ''' <summary>
    ''' 説明資料 1スムーズ
    ''' </summary>
    <XmlAttribute>
    Public Property Tsuchi1 As Integer

    ''' <summary>
    ''' 通院時の留意事項 1聴取した
    ''' </summary>
    <XmlAttribute>
    Public Property Tsuchi2 As Integer

    ''' <summary>
    ''' 歯科受診ガイド 1あり
    ''' </summary>
    <XmlAttribute>
    Public Property Tsuchi3 As Integer

    ''' <summary>
    ''' 説明資料の理由
    ''' </summary>
    <XmlAttribute>
    Public Property Tsuchi4 As Integer

    ''' <summary>
    ''' 通院時の留意事項の理由
    ''' </summary>
    <XmlAttribute>
    Public Property Tsuchi5 As Integer

    ''' <summary>
    ''' 歯科受診ガイドの理由
    ''' </summary>
    <XmlAttribute>
    Public Property Tsuchi6 As Integer

    '●チェックリスト/事前確認事項

    ''' <summary>
    ''' １日の生活状況の確認 1確認した
    ''' </summary>
    <XmlAttribute>
    Public Property Kakunin1 As Integer

    ''' <summary>
    ''' （２）かかりつけ歯科医師の有無 1確認した
    ''' </summary>
    <XmlAttribute>
    Public Property Kakunin2 As Integer

    ''' <summary>
    ''' 歯科診療に関する不安や質問等の確認
    ''' 3なし
    ''' </summary>
    <XmlAttribute>
    Public Property Kakunin3 As Integer

    ''' <summary>
    ''' 定期的な歯科受診の必要性についての理解
    ''' </summary>
    <XmlAttribute>
    Public Property Kakunin4 As Integer

    ''' <summary>
    ''' 摂食・嚥下機能の評価結果 3実施せず
    ''' </summary>
    <XmlAttribute>
    Public Property Kakunin5 As Integer

    ''' <summary>
    ''' 3のうえ 実施できない理由   6体力不足
    ''' </summary>
    <XmlAttribute>
    Public Property Kakunin6 As Integer

    ''' <summary>
    ''' ブラッシング自信度 0不明
    ''' </summary>
    <XmlAttribute>
    Public Property Kakunin7 As Integer

    '■初診時課題
    ''' <summary>
    ''' 初診時課題 未入力 2総合計
    ''' </summary>
    <XmlAttribute>
    Public Property SHISYU As Integer

    '＊＊＊テキスト系データ＊＊＊
    ''' <summary>
    ''' 時
    ''' </summary>
    <XmlElement>
    Public Property TsuchiOther As String

    ''' <summary>
    ''' ブラッシング自信度
    ''' </summary>
    <XmlElement>
    Public Property Kakunin7Other As String

#Region " ICloneable の実装 "

    ''' <summary>
    ''' Only Integer and String members, so MemberwiseClone leaves nothing shared that can change.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim item As ElnozoShisyuItem = Me.MemberwiseClone

        Return item
    End Function


#End Region 'ICloneable の実装

End Class

''' <summary>
''' 初診時課題（相談項目）データ
''' </summary>
Public Class ElnozoKokuItem
    Implements ICloneable

    ''' <summary>
    ''' 1. 患者状態の評価 （ ）
    ''' </summary>
    ''' <remarks>ペリオ・アセスメント</remarks>
    <XmlAttribute>
    Public Property PerioHyoka As String

    ''' <summary>
    ''' 2.口腔衛生状態の評価 （ ）
    ''' </summary>
    ''' <remarks>口腔衛生（初期）</remarks>
    <XmlAttribute>
    Public Property KogoHyoka As String

    ''' <summary>
    ''' 3.総合評価 （ ）
    ''' </summary>
    ''' <remarks>総合評価</remarks>
    <XmlAttribute>
    Public Property SogoHyoka As String

    ''' <summary>
    ''' 1.Dr診察終了時の問診及び治療に関する説明内容等に関する事項.項目.（ ）C
    ''' </summary>
    <XmlAttribute>
    Public Property is_caries As Integer


    ''' <summary>
    ''' 2.Dr診察終了時の問診及び治療に関する説明内容等に関する事項.項目.（ ）P
    ''' </summary>
    ''' <remarks>P：ペリオドンタルヘルス （ペリオJ-POD 入力）</remarks>
    <XmlAttribute>
    Public Property is_scaling As Integer

    ''' <summary>
    ''' 3.Dr診察終了時の問診及び治療に関する説明内容等に関する事項.項目.（ ）T
    ''' </summary>
    ''' <remarks>T：口腔機能（TCHF⇒顎機能異常）</remarks>
    <XmlAttribute>
    Public Property is_temporo_mandibular_disorder As Integer


    ''' <summary>
    ''' 4.Dr診察終了時の問診及び治療に関する説明内容等に関する事項.項目.（ ）S
    ''' </summary>
    ''' <remarks>S：特にフォロー必要（口腔環境アセスメント）</remarks>
    <XmlAttribute>
    Public Property is_periodontal_disease As Integer


    ''' <summary>
    ''' 5.Dr診察終了時の問診及び治療に関する説明内容等に関する事項.項目.（ ）その他
    ''' </summary>
    <XmlAttribute>
    Public Property is_other_instructions_of_doctor As Integer


    '----------------------------------------------------------
    ''' <summary>
    ''' 唾液検査 検体での唾液PH値が5.5の場合に記入XⅹⅩの形式で小数点第1位まで記録・比較
    ''' </summary>
    ''' <remarks>備考欄</remarks>
    <XmlAttribute>
    Public Property ph_value As Double

    ''' <summary>
    ''' 再診時チェックへの所見のコメント
    ''' </summary>
    ''' <remarks>備考欄</remarks>
    <XmlAttribute>
    Public Property note As String

#Region " ICloneable の実装 "

    ''' <summary>
    ''' Members are only String, Integer and Double, so the shallow copy needs no further copying.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim item As ElnozoKokuItem = Me.MemberwiseClone

        Return item
    End Function

#End Region 'ICloneable の実装

End Class
