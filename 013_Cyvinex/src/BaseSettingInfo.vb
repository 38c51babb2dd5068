' Holds the base settings as one flat object that XmlSerializer turns into XML and back, with each
' public field or property written as a child element of the same name. The class has no methods
' and needs no call order: deserializing creates an instance through the implicit parameterless
' constructor, so the initializers run first. Only the elements present in the file then overwrite
' those values, so a setting missing from an older file keeps the default shown here. The list
' field Tantosya is marked XmlElement, so its items appear as repeated Tantosya elements with no
' wrapper element. Colour settings are hex strings such as "#FF0000", not Color values.
Imports System.Xml.Serialization
''' <summary>
''' BaseSettingから読み込んだ内容保持用
''' </summary>
Public Class BaseSettingInfo
    ''' <summary>プラークのモード</summary>
    <XmlElement()>
    Public PlaqueMode As PlaqueModeEnum = PlaqueModeEnum.OLeary
    ''' <summary>プラークの計算にクラウンをふくむかどうか</summary>
    <XmlElement()>
    Public PlaqueCrownFlg As Boolean = True
    ''' <summary>プラークのコントラストをかさあげするかどうか</summary>
    <XmlElement()>
    Public PlaquePictureMoreContrast As Boolean = False
    ''' <summary>オーバーレイを反転して表示させるかどうか</summary>
    <XmlElement()>
    Public HantenFlg As Boolean = False
    ''' <summary>プラークのグラフ基準の緑線</summary>
    <XmlElement()>
    Public PlaqueGraphIndex As Integer = 20
    ''' <summary>プラークのグラフ最大値の赤線</summary>
    <XmlElement()>
    Public PlaqueGraphMaxIndex As Integer = 40
    ''' <summary>プラークのグラフ基準線の色</summary>
    <XmlElement()>
    Public PlaqueGraphColor As String = "#80FFFF"
    ''' <summary>プラークの指導の自動表示</summary>
    <XmlElement()>
    Public PlaqueAutoBiko As PlaqueBikoEnum = PlaqueBikoEnum.No
    ''' <summary>PLAQUE指導設定が０のときのデフォルト値</summary>
    <XmlElement()>
    Public PlaqueShidoDefMin As Integer = 15
    ''' <summary>ポケットのモード</summary>
    <XmlElement()>
    Public PocketMode As PocketModeEnum = PocketModeEnum.Mode6
    ''' <summary>インプラントのポケットの計算をするかどうか</summary>
    <XmlElement()>
    Public PocketImplantFlg As Boolean = True
    ''' <summary>グラフにカーソルを入れた場合に音を出すか</summary>
    <XmlElement()>
    Public PocketSound As Boolean = False
    ''' <summary>出血の表示の種類</summary>
    <XmlElement()>
    Public PocketBloodMode As PocketBloodModeEnum = PocketBloodModeEnum.PocketBloodBui
    ''' <summary>ポケットのデフォルト値の位置</summary>
    <XmlElement()>
    Public PocketDefaultDepth As Integer = 0
    ''' <summary>ポケットのデフォルト値の大きさ</summary>
    <XmlElement()>
    Public PocketDefaultTaisyuku As Integer = 0
    ''' <summary>出血の位置</summary>
    <XmlElement()>
    Public PocketBloodBeforeAfter As PocketBloodBAEnum = PocketBloodBAEnum.Before
    ''' <summary>ポケットのフルカチの自動計算</summary>
    <XmlElement()>
    Public PocketFurcationMode As PocketFurcationEnum = PocketFurcationEnum.Normal
    ''' <summary>最大値に対して自動計算するかどうか</summary>
    <XmlElement()>
    Public PocketMaxMode As Boolean = False
    ''' <summary>幅０の場合に0にするかどうか</summary>
    <XmlElement()>
    Public PocketDoyo0Mode As Boolean = False
    ''' <summary>同幅１の部分をだんらんで表示するかどうか</summary>
    <XmlElement()>
    Public PocketDoyoImgMode As Boolean = False
    ''' <summary>同幅２以上の部分をあらわす数字</summary>
    <XmlElement()>
    Public PocketDoyoRomaMode As Boolean = False
    ''' <summary>ポケットの検診結果にユーロデータを取り込むかどうか</summary>
    <XmlElement()>
    Public PocketWithEuroData As Boolean = False
    ''' <summary>過去との引き継ぎラインを表示するかどうか</summary>
    <XmlElement()>
    Public PocketLineMode As Boolean = False
    ''' <summary>前歯の表示をＳＨとするかＫとするか</summary>
    <XmlElement()>
    Public PocketSHHyojiValue As Boolean = False
    ''' <summary>インプラントのポケット部分の計算をしないかどうか</summary>
    <XmlElement()>
    Public PocketImplantCalcFlg As Boolean = False
    ''' <summary>ポケットの比較対象の設定(過去と比べるか、検診日と比較するかS,Py,過去と比較するP)</summary>
    <XmlElement()>
    Public PocketHikakuModeKbn As Integer = 0
    ''' <summary>ポケットの比較対象の設定(過去と比べるか、検診日と比較するかS)</summary>
    <XmlElement()>
    Public PocketHikakuModeSFlg As Boolean = False
    ''' <summary>ポケットの比較対象の設定(過去と比べるか、検診日と比較するかP)</summary>
    <XmlElement()>
    Public PocketHikakuModePFlg As Boolean = False
    ''' <summary>ポケットの比較対象の設定(過去と比べるか、検診日と比較するかPy)</summary>
    <XmlElement()>
    Public PocketHikakuModePyFlg As Boolean = False
    ''' <summary>ポケットの指導の自動表示</summary>
    <XmlElement()>
    Public PocketAutoBiko As PocketBikoEnum = PocketBikoEnum.No
    ''' <summary>診断結果汎用部を表示するかどうか</summary>
    <XmlElement()>
    Public PocketHanteiBui As Boolean = True
    ''' <summary>画像を保存するかどうか</summary>
    <XmlElement()>
    Public PPSavePictureKbn As Integer = 1
    ''' <summary>画像を保存する場合に歯科衛生士を選択するかどうか</summary>
    <XmlElement()>
    Public PPRecheckTantoEiseishi As Boolean = False
    ''' <summary>保存の時に保存日をＤＢに保存するか</summary>
    <XmlElement()>
    Public PPPrintSakuseibi As Boolean = False
    ''' <summary>初期印刷前歯Ａ</summary>
    <XmlElement()>
    Public PocketH1 As Boolean = True
    ''' <summary>初期印刷前歯Ｂ</summary>
    <XmlElement()>
    Public PocketH2 As Boolean = True
    ''' <summary>初期印刷前歯Ｃ</summary>
    <XmlElement()>
    Public PocketH3 As Boolean = True
    ''' <summary>初期印刷前歯Ｄ</summary>
    <XmlElement()>
    Public PocketH4 As Boolean = True
    ''' <summary>初期印刷前歯Ｅ</summary>
    <XmlElement()>
    Public PocketH5 As Boolean = True
    ''' <summary>初期印刷臼歯Ｆ</summary>
    <XmlElement()>
    Public PocketH6 As Boolean = False
    ''' <summary>初期印刷臼歯Ｇ</summary>
    <XmlElement()>
    Public PocketH7 As Boolean = False
    ''' <summary>初期印刷臼歯Ｈ</summary>
    <XmlElement()>
    Public PocketH8 As Boolean = False
    ''' <summary>初期印刷臼歯Ｉ</summary>
    <XmlElement()>
    Public PocketH9 As Boolean = False
    ''' <summary>画像描画時Index描画の文字をひかくいろにするかどうか</summary>
    <XmlElement()>
    Public PPImageDrawIndexFlg As Boolean = False
    ''' <summary>虫歯の欠損部分に補綴を入れるかどうか</summary>
    <XmlElement()>
    Public KokuKesonHotetsuFlg As Boolean = False
    ''' <summary>インプラントフラグ</summary>
    <XmlElement()>
    Public KokuImplantFlg As Boolean = False
    ''' <summary>虫歯印刷を引き継ぎ</summary>
    <XmlElement()>
    Public KokuPrintCPKFlg As Boolean = True
    ''' <summary>虫歯印刷に補綴を含む</summary>
    <XmlElement()>
    Public KokuPrintHotetsu As Boolean = True
    ''' <summary>虫歯の半埋伏・欠損部分の補綴をまとめて入力するかどうか</summary>
    <XmlElement()>
    Public KokuHanmaifukuKessonMode As Boolean = True
    ''' <summary>表示順</summary>
    <XmlElement()>
    Public PatientRool As Integer = 0
    ''' <summary>テストサーバーに接続するときのIP</summary>
    <XmlElement()>
    Public NhosaServerIP As String = ""
    ''' <summary>矯正の差分ファイル保存場所</summary>
    <XmlElement()>
    Public DeltaPath As String = ""
    ''' <summary>資格確認時、バックアップのチェックをしない場合にTrue</summary>
    <XmlElement()>
    Public NotCheckBackup As Boolean = False
    ''' <summary>事務用一般共通で使用しているオプション</summary>
    <XmlElement()>
    Public UseNetJyusyo As Boolean
    ''' <summary>担当者項目</summary>
    <XmlElement()>
    Public Tantosya As List(Of TantosyaItem)
    ''' <summary>概算見積もり・カルテ印刷時の消費税率</summary>
    <XmlElement()>
    Public Syohizei As Integer = 10
    ''' <summary>概算見積もりの印刷機能をオンにするかどうか</summary>
    <XmlElement()>
    Public QuotationPrintFlg As Boolean = True
    ''' <summary>概算見積もりの過去のデータの色</summary>
    <XmlElement()>
    Public QuotationPrintColor As String = "#FF0000"
    ''' <summary>概算見積もりの印刷時、最後の明細のみ表示する</summary>
    <XmlElement()>
    Public QuotationPrintLastMeisaiFlg As Boolean = False
    ''' <summary>概算見積もりの割引を税込みの状態で行う</summary>
    <XmlElement()>
    Public QuotationDiscountBeforeTaxFlg As Boolean = False
    ''' <summary>配色情報</summary>
    <XmlElement()>
    Public ColorInfo As ColorItem
    ''' <summary>画像の出力量設定情報</summary>
    <XmlElement()>
    Public PictureExportRule As String = ""
    ''' <summary>口腔内写真のIndexの数</summary>
    <XmlElement()>
    Public RCCount As Integer = 16
    ''' <summary>診察日結果でOKと判断する値</summary>
    <XmlElement()>
    Public Diag1Value As Integer = 15
    ''' <summary>診察日結果でOKと見なすポケットの深さ</summary>
    <XmlElement()>
    Public Diag1Point As Integer = 1
    ''' <summary>診察日結果で「有」の判断色</summary>
    <XmlElement()>
    Public Diag1Color As String = "#0000FF"
    ''' <summary>診察日結果で要観察と判断する値</summary>
    <XmlElement()>
    Public Diag2Value As Integer = 21
    ''' <summary>診察日結果で要観察と判断する場合のポケットの個数</summary>
    <XmlElement()>
    Public Diag2Point As Integer = 50
    ''' <summary>診察日結果で「要観察」の判断色</summary>
    <XmlElement()>
    Public Diag2Color As String = "#FFFF00"
    ''' <summary>診察日結果で要精密検査と判断する値</summary>
    <XmlElement()>
    Public Diag3Value As Integer = 31
    ''' <summary>診察日結果で要精密検査と判断する場合のポケットの個数</summary>
    <XmlElement()>
    Public Diag3Point As Integer = 2500
    ''' <summary>診察日結果で「要精密検査」の判断色</summary>
    <XmlElement()>
    Public Diag3Color As String = "#FF0000"
    ''' <summary>動画機能を使用できるか</summary>
    <XmlElement()>
    Public VideoUnLock As Boolean = False
    ''' <summary>見積書の作成日を保存する</summary>
    <XmlElement()>
    Public QuotationSakuseibi As Boolean = False
    ''' <summary>パンフレットの作成日を保存する</summary>
    <XmlElement()>
    Public PamphletSakuseibi As Boolean = False
    ''' <summary>投薬の作成日を保存する</summary>
    <XmlElement()>
    Public MedicineSakuseibi As Boolean = False
    ''' <summary>投薬の作成者を保存する</summary>
    <XmlElement()>
    Public MedicineName As Boolean = False
    ''' <summary>パンフレットの作成者を保存する</summary>
    <XmlElement()>
    Public PamphletName As Boolean = False
    ''' <summary>問診欄のフォーマット１</summary>
    <XmlElement()>
    Public Monshin1Name As String = ""
    ''' <summary>問診欄のフォーマット２</summary>
    <XmlElement()>
    Public Monshin2Name As String = ""
    ''' <summary>シャープネス Ｐ</summary>
    <XmlElement()>
    Public UnsharpP As Integer = 100
    ''' <summary>シャープネス Ｒ</summary>
    <XmlElement()>
    Public UnsharpR As Integer = 5
    ''' <summary>シャープネス Ｓ</summary>
    <XmlElement()>
    Public UnsharpS As Integer = 0
    ''' <summary>レイアウトのページの色情報</summary>
    <XmlElement()>
    Public LayoutSetColor As String = "#FFFFFF"
    ''' <summary>確認できる写真の過去何年分</summary>
    <XmlElement()>
    Public PictureAllYear As Integer = 5
    ''' <summary>写真で過去のデータを再度選択する必要がある</summary>
    <XmlElement()>
    Public PictureKHReSelectedFlg As Boolean = False
#Region "XML"
    ''' <summary>PlaqueのXML印刷</summary>
    <XmlElement()>
    Public PrintXMLPla As String = ""
    ''' <summary>pocket印刷１</summary>
    <XmlElement()>
    Public PrintXMLPok1 As String = ""
    ''' <summary>pocket印刷６</summary>
    <XmlElement()>
    Public PrintXMLPok6 As String = ""
    ''' <summary>虫歯印刷</summary>
    <XmlElement()>
    Public PrintXMLKoku As String = ""
    ''' <summary>表紙印刷</summary>
    <XmlElement()>
    Public PrintXMLHyoshi As String = ""
    ''' <summary>矯正印刷</summary>
    <XmlElement()>
    Public PrintXMLOrtho As String = ""
#End Region
#Region "Print関連"
    ''' <summary>引継ぎの時に検診日を表示するかどうか</summary>
    <XmlElement()>
    Public PrintDate0Flg As Boolean = False
    ''' <summary>引き継ぎの時に写真の日付を表示するかどうか</summary>
    <XmlElement()>
    Public PrintDatePictureFlg As Boolean = False
    ''' <summary>引き継ぎの時にポケットの日付を表示するかどうか</summary>
    <XmlElement()>
    Public PrintDatePocketFlg As Boolean = False
    ''' <summary>引き継ぎの時にプラークの日付を表示するかどうか</summary>
    <XmlElement()>
    Public PrintDatePlaqueFlg As Boolean = False
    ''' <summary>引き継ぎの時に虫歯の日付を表示するかどうか</summary>
    <XmlElement()>
    Public PrintDateKokuFlg As Boolean = False
    ''' <summary>
    ''' Like the PrintDate flags above it, this flag defaults to False, so a settings file written
    ''' without this element deserializes with it off. The XmlElement attribute gives it an element
    ''' named PrintTouchKaruteFlg, so renaming the field would stop existing files from filling it.
    ''' </summary>
    <XmlElement()>
    Public PrintTouchKaruteFlg As Boolean = False
    ''' <summary>患者メモエリアを何行表示にするかどうか</summary>
    <XmlElement()>
    Public KanjyaMemoMasterCount As Integer = 4
    ''' <summary>患者メモマスタのフォントサイズ</summary>
    <XmlElement()>
    Public KanjyaMemoMasterFontSize As Integer = 1
#End Region
#Region "印刷関連"
    ''' <summary>全てのカルテで窓を表示するどうか</summary>
    <XmlElement()>
    Public WindowDateAllFlg As Boolean = False
    ''' <summary>全てのカルテで治療歴ウインドウを表示するどうか</summary>
    <XmlElement()>
    Public WindowHyojiAllFlg As Boolean = False
#End Region
#Region "動画"
    ''' <summary>動画品質</summary>
    <XmlElement()>
    Public VideoBitrate As Integer = 2000000
    ''' <summary>動画エンジン</summary>
    <XmlElement()>
    Public VideoEngine As Integer = 0
#End Region
#Region "debug"
    ''' <summary>写真のレイアウトの印刷に日付もふくめる</summary>
    <XmlElement()>
    Public PictureLayoutOpeDate As Boolean = False
    ''' <summary>バージョンアップ中かを判断するフラグ</summary>
    <XmlElement()>
    Public NotVersionUP As Boolean = False
    ''' <summary>タブレットの反応を設定から行う</summary>
    <XmlElement()>
    Public TW8Flg As Boolean = False
#End Region
#Region "KarteNote"
    ''' <summary>カルテノートのデフォルトの幅</summary>
    <XmlElement()>
    Public Property KarteNoteDefaultWidth As Integer = 1400
    ''' <summary>カルテノートで新しく作成するノートのデフォルトの高さ</summary>
    <XmlElement()>
    Public Property KarteNoteDefaultHeight As Integer = 2000
    ''' <summary>カルテノートで新しくノートを作成する場合にどれだけずつ延ばしてくか</summary>
    <XmlElement()>
    Public Property KarteNoteStreachHeight As Integer = 200
    ''' <summary>カルテノートで画像をいれる割合</summary>
    <XmlElement()>
    Public Property KarteNoteImagePercent As Integer = 30
    ''' <summary>カルテノートで画像をいれうる最大の縦幅</summary>
    <XmlElement()>
    Public Property KarteNoteMaxImageHeight As Integer = 0
    ''' <summary>カルテノートで１行目表示の定数</summary>
    <XmlElement()>
    Public Property KarteNoteDefaultLine1 As Integer = 0
    ''' <summary>カルテノートで２行目表示の定数</summary>
    <XmlElement()>
    Public Property KarteNoteDefaultLine2 As Integer = 0
    ''' <summary>カルテノートで３行目表示の定数</summary>
    <XmlElement()>
    Public Property KarteNoteDefaultLine3 As Integer = 0
    ''' <summary>カルテノートで表示されるラインの色</summary>
    <XmlElement()>
    Public Property KarteNoteLineColor As String = "#000000"
    ''' <summary>カルテノートの非表示対象を切り替えるかどうか</summary>
    <XmlElement()>
    Public Property KarteNoteImageTextFlg As Boolean = False
    ''' <summary>カルテノートの黒板メニューのFlag</summary>
    <XmlElement()>
    Public Property KarteNoteMenuFlg As Boolean = True
    ''' <summary>カルテノートの自動で保存するかのflg</summary>
    <XmlElement()>
    Public Property KarteNoteAutoSaveFlg As Boolean = False
#End Region
End Class
