Imports System.IO
Imports Leadtools.Codecs


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

#Region "エラーチェック用定数"

    ''' <summary>コンバート用インスタンス</summary>
    Private codec As RasterCodecs

    ''' <summary>現在処理中の患者CD</summary>
    Private KanjyaCode As Integer

    ''' <summary>
    ''' Log is a StreamWriter, so whatever opens it has to flush and close it. The Dispose override
    ''' in this file releases only the components container, not this writer.
    ''' </summary>
    Private Log As StreamWriter
    Private LogFileName As String


#End Region

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' InitializeComponent here does not create components, so it can be Nothing; this
            ' check avoids a NullReferenceException when the form is disposed.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' This sits in Finally so the base form is still disposed even if disposing components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMain))
        Me.tNDF = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CmdFolder = New System.Windows.Forms.Button()
        Me.CmdPlaque = New System.Windows.Forms.Button()
        Me.CmdPrepare = New System.Windows.Forms.Button()
        Me.CmdPocket = New System.Windows.Forms.Button()
        Me.CmdKoku = New System.Windows.Forms.Button()
        Me.CmdPicture = New System.Windows.Forms.Button()
        Me.CmdQuotation = New System.Windows.Forms.Button()
        Me.CmdAll = New System.Windows.Forms.Button()
        Me.PB = New System.Windows.Forms.ProgressBar()
        Me.LblStatus = New System.Windows.Forms.Label()
        Me.ChkCSV = New System.Windows.Forms.CheckBox()
        Me.CmdKanjyaCheck = New System.Windows.Forms.Button()
        Me.ChkMove = New System.Windows.Forms.CheckBox()
        Me.ChkThum = New System.Windows.Forms.CheckBox()
        Me.ChkX = New System.Windows.Forms.CheckBox()
        Me.CmdYakujyo = New System.Windows.Forms.Button()
        Me.CmdPam = New System.Windows.Forms.Button()
        Me.CmdLetter = New System.Windows.Forms.Button()
        Me.CmdRisk = New System.Windows.Forms.Button()
        Me.CmdEuro = New System.Windows.Forms.Button()
        Me.CmdHanyo = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.FD = New System.Windows.Forms.FolderBrowserDialog()
        Me.CmdKanjyaKbn = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.tName = New System.Windows.Forms.TextBox()
        Me.tKarute = New System.Windows.Forms.TextBox()
        Me.CmdKanjya = New System.Windows.Forms.Button()
        Me.ChkError = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'tNDF
        '
        Me.tNDF.Location = New System.Drawing.Point(114, 12)
        Me.tNDF.Name = "tNDF"
        Me.tNDF.ReadOnly = True
        Me.tNDF.Size = New System.Drawing.Size(251, 19)
        Me.tNDF.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(15, 15)
        Me.Label1.Margin = New System.Windows.Forms.Padding(6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(63, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "NDFフォルダ"
        '
        'CmdFolder
        '
        Me.CmdFolder.Location = New System.Drawing.Point(371, 10)
        Me.CmdFolder.Name = "CmdFolder"
        Me.CmdFolder.Size = New System.Drawing.Size(75, 23)
        Me.CmdFolder.TabIndex = 2
        Me.CmdFolder.Text = "参照"
        Me.CmdFolder.UseVisualStyleBackColor = True
        '
        'CmdPlaque
        '
        Me.CmdPlaque.Location = New System.Drawing.Point(17, 183)
        Me.CmdPlaque.Name = "CmdPlaque"
        Me.CmdPlaque.Size = New System.Drawing.Size(75, 23)
        Me.CmdPlaque.TabIndex = 8
        Me.CmdPlaque.Text = "プラーク"
        Me.CmdPlaque.UseVisualStyleBackColor = True
        '
        'CmdPrepare
        '
        Me.CmdPrepare.Location = New System.Drawing.Point(134, 132)
        Me.CmdPrepare.Name = "CmdPrepare"
        Me.CmdPrepare.Size = New System.Drawing.Size(111, 23)
        Me.CmdPrepare.TabIndex = 6
        Me.CmdPrepare.Text = "事前準備"
        Me.CmdPrepare.UseVisualStyleBackColor = True
        '
        'CmdPocket
        '
        Me.CmdPocket.Location = New System.Drawing.Point(98, 183)
        Me.CmdPocket.Name = "CmdPocket"
        Me.CmdPocket.Size = New System.Drawing.Size(75, 23)
        Me.CmdPocket.TabIndex = 9
        Me.CmdPocket.Text = "ポケット"
        Me.CmdPocket.UseVisualStyleBackColor = True
        '
        'CmdKoku
        '
        Me.CmdKoku.Location = New System.Drawing.Point(179, 183)
        Me.CmdKoku.Name = "CmdKoku"
        Me.CmdKoku.Size = New System.Drawing.Size(75, 23)
        Me.CmdKoku.TabIndex = 10
        Me.CmdKoku.Text = "口腔内情報"
        Me.CmdKoku.UseVisualStyleBackColor = True
        '
        'CmdPicture
        '
        Me.CmdPicture.Location = New System.Drawing.Point(260, 183)
        Me.CmdPicture.Name = "CmdPicture"
        Me.CmdPicture.Size = New System.Drawing.Size(75, 23)
        Me.CmdPicture.TabIndex = 11
        Me.CmdPicture.Text = "写真管理"
        Me.CmdPicture.UseVisualStyleBackColor = True
        '
        'CmdQuotation
        '
        Me.CmdQuotation.Location = New System.Drawing.Point(341, 183)
        Me.CmdQuotation.Name = "CmdQuotation"
        Me.CmdQuotation.Size = New System.Drawing.Size(75, 23)
        Me.CmdQuotation.TabIndex = 12
        Me.CmdQuotation.Text = "見積"
        Me.CmdQuotation.UseVisualStyleBackColor = True
        '
        'CmdAll
        '
        Me.CmdAll.Location = New System.Drawing.Point(251, 132)
        Me.CmdAll.Name = "CmdAll"
        Me.CmdAll.Size = New System.Drawing.Size(111, 23)
        Me.CmdAll.TabIndex = 7
        Me.CmdAll.Text = "一括コンバート"
        Me.CmdAll.UseVisualStyleBackColor = True
        '
        'PB
        '
        Me.PB.Location = New System.Drawing.Point(17, 73)
        Me.PB.Name = "PB"
        Me.PB.Size = New System.Drawing.Size(429, 23)
        Me.PB.TabIndex = 3
        '
        'LblStatus
        '
        Me.LblStatus.AutoSize = True
        Me.LblStatus.Location = New System.Drawing.Point(17, 104)
        Me.LblStatus.Name = "LblStatus"
        Me.LblStatus.Size = New System.Drawing.Size(38, 12)
        Me.LblStatus.TabIndex = 4
        Me.LblStatus.Text = "Label2"
        '
        'ChkCSV
        '
        Me.ChkCSV.AutoSize = True
        Me.ChkCSV.Location = New System.Drawing.Point(17, 332)
        Me.ChkCSV.Name = "ChkCSV"
        Me.ChkCSV.Size = New System.Drawing.Size(288, 16)
        Me.ChkCSV.TabIndex = 20
        Me.ChkCSV.Text = "actionGATE相互運用用の患者CSVファイルを作成する"
        Me.ChkCSV.UseVisualStyleBackColor = True
        '
        'CmdKanjyaCheck
        '
        Me.CmdKanjyaCheck.Location = New System.Drawing.Point(17, 132)
        Me.CmdKanjyaCheck.Name = "CmdKanjyaCheck"
        Me.CmdKanjyaCheck.Size = New System.Drawing.Size(111, 23)
        Me.CmdKanjyaCheck.TabIndex = 5
        Me.CmdKanjyaCheck.Text = "患者チェック"
        Me.CmdKanjyaCheck.UseVisualStyleBackColor = True
        '
        'ChkMove
        '
        Me.ChkMove.AutoSize = True
        Me.ChkMove.Location = New System.Drawing.Point(17, 354)
        Me.ChkMove.Name = "ChkMove"
        Me.ChkMove.Size = New System.Drawing.Size(386, 16)
        Me.ChkMove.TabIndex = 21
        Me.ChkMove.Text = "写真ファイルはコピーではなく移動を行う（同一ドライブ内で速度が向上します）"
        Me.ChkMove.UseVisualStyleBackColor = True
        '
        'ChkThum
        '
        Me.ChkThum.AutoSize = True
        Me.ChkThum.Location = New System.Drawing.Point(17, 376)
        Me.ChkThum.Name = "ChkThum"
        Me.ChkThum.Size = New System.Drawing.Size(192, 16)
        Me.ChkThum.TabIndex = 22
        Me.ChkThum.Text = "サムネイルファイルも一緒に作成する"
        Me.ChkThum.UseVisualStyleBackColor = True
        '
        'ChkX
        '
        Me.ChkX.AutoSize = True
        Me.ChkX.Location = New System.Drawing.Point(17, 420)
        Me.ChkX.Name = "ChkX"
        Me.ChkX.Size = New System.Drawing.Size(186, 16)
        Me.ChkX.TabIndex = 24
        Me.ChkX.Text = "レントゲンファイルをコンバートしない"
        Me.ChkX.UseVisualStyleBackColor = True
        '
        'CmdYakujyo
        '
        Me.CmdYakujyo.Location = New System.Drawing.Point(17, 240)
        Me.CmdYakujyo.Name = "CmdYakujyo"
        Me.CmdYakujyo.Size = New System.Drawing.Size(156, 23)
        Me.CmdYakujyo.TabIndex = 17
        Me.CmdYakujyo.Text = "薬剤情報マスタ"
        Me.CmdYakujyo.UseVisualStyleBackColor = True
        '
        'CmdPam
        '
        Me.CmdPam.Location = New System.Drawing.Point(179, 240)
        Me.CmdPam.Name = "CmdPam"
        Me.CmdPam.Size = New System.Drawing.Size(156, 23)
        Me.CmdPam.TabIndex = 18
        Me.CmdPam.Text = "パンフレットマスタ"
        Me.CmdPam.UseVisualStyleBackColor = True
        '
        'CmdLetter
        '
        Me.CmdLetter.Location = New System.Drawing.Point(17, 269)
        Me.CmdLetter.Name = "CmdLetter"
        Me.CmdLetter.Size = New System.Drawing.Size(156, 23)
        Me.CmdLetter.TabIndex = 19
        Me.CmdLetter.Text = "はがきマスタ"
        Me.CmdLetter.UseVisualStyleBackColor = True
        '
        'CmdRisk
        '
        Me.CmdRisk.Location = New System.Drawing.Point(17, 211)
        Me.CmdRisk.Name = "CmdRisk"
        Me.CmdRisk.Size = New System.Drawing.Size(75, 23)
        Me.CmdRisk.TabIndex = 13
        Me.CmdRisk.Text = "リスク管理"
        Me.CmdRisk.UseVisualStyleBackColor = True
        '
        'CmdEuro
        '
        Me.CmdEuro.Location = New System.Drawing.Point(98, 212)
        Me.CmdEuro.Name = "CmdEuro"
        Me.CmdEuro.Size = New System.Drawing.Size(75, 23)
        Me.CmdEuro.TabIndex = 14
        Me.CmdEuro.Text = "ユーロプラス"
        Me.CmdEuro.UseVisualStyleBackColor = True
        '
        'CmdHanyo
        '
        Me.CmdHanyo.Location = New System.Drawing.Point(179, 212)
        Me.CmdHanyo.Name = "CmdHanyo"
        Me.CmdHanyo.Size = New System.Drawing.Size(75, 23)
        Me.CmdHanyo.TabIndex = 15
        Me.CmdHanyo.Text = "汎用データ"
        Me.CmdHanyo.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("MS UI Gothic", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label2.Location = New System.Drawing.Point(40, 395)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(268, 22)
        Me.Label2.TabIndex = 23
        Me.Label2.Text = "作成しないほうがコンバートが早く終わります。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "サムネイルファイルは１回目の表示" & _
    "時に自動的に作成されます"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("MS UI Gothic", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label3.Location = New System.Drawing.Point(40, 439)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(229, 11)
        Me.Label3.TabIndex = 25
        Me.Label3.Text = "actionGATE連動運用時は、チェックを外してください"
        '
        'CmdKanjyaKbn
        '
        Me.CmdKanjyaKbn.Location = New System.Drawing.Point(260, 212)
        Me.CmdKanjyaKbn.Name = "CmdKanjyaKbn"
        Me.CmdKanjyaKbn.Size = New System.Drawing.Size(75, 23)
        Me.CmdKanjyaKbn.TabIndex = 16
        Me.CmdKanjyaKbn.Text = "患者区分"
        Me.CmdKanjyaKbn.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(15, 40)
        Me.Label4.Margin = New System.Windows.Forms.Padding(6)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(53, 12)
        Me.Label4.TabIndex = 26
        Me.Label4.Text = "特定患者"
        '
        'tName
        '
        Me.tName.Location = New System.Drawing.Point(179, 37)
        Me.tName.Name = "tName"
        Me.tName.ReadOnly = True
        Me.tName.Size = New System.Drawing.Size(186, 19)
        Me.tName.TabIndex = 27
        '
        'tKarute
        '
        Me.tKarute.Location = New System.Drawing.Point(114, 37)
        Me.tKarute.Name = "tKarute"
        Me.tKarute.Size = New System.Drawing.Size(59, 19)
        Me.tKarute.TabIndex = 28
        '
        'CmdKanjya
        '
        Me.CmdKanjya.Location = New System.Drawing.Point(371, 35)
        Me.CmdKanjya.Name = "CmdKanjya"
        Me.CmdKanjya.Size = New System.Drawing.Size(75, 23)
        Me.CmdKanjya.TabIndex = 29
        Me.CmdKanjya.Text = "確認"
        Me.CmdKanjya.UseVisualStyleBackColor = True
        '
        'ChkError
        '
        Me.ChkError.AutoSize = True
        Me.ChkError.Location = New System.Drawing.Point(17, 310)
        Me.ChkError.Name = "ChkError"
        Me.ChkError.Size = New System.Drawing.Size(358, 16)
        Me.ChkError.TabIndex = 30
        Me.ChkError.Text = "エラーによる停止を抑制する（ディスクエラーが多い場合にご利用ください）"
        Me.ChkError.UseVisualStyleBackColor = True
        '
        'FrmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(463, 459)
        Me.Controls.Add(Me.ChkError)
        Me.Controls.Add(Me.CmdKanjya)
        Me.Controls.Add(Me.tKarute)
        Me.Controls.Add(Me.tName)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.CmdKanjyaKbn)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.CmdHanyo)
        Me.Controls.Add(Me.CmdEuro)
        Me.Controls.Add(Me.CmdRisk)
        Me.Controls.Add(Me.CmdLetter)
        Me.Controls.Add(Me.CmdPam)
        Me.Controls.Add(Me.CmdYakujyo)
        Me.Controls.Add(Me.ChkX)
        Me.Controls.Add(Me.ChkThum)
        Me.Controls.Add(Me.ChkMove)
        Me.Controls.Add(Me.CmdKanjyaCheck)
        Me.Controls.Add(Me.ChkCSV)
        Me.Controls.Add(Me.LblStatus)
        Me.Controls.Add(Me.PB)
        Me.Controls.Add(Me.CmdAll)
        Me.Controls.Add(Me.CmdQuotation)
        Me.Controls.Add(Me.CmdPicture)
        Me.Controls.Add(Me.CmdKoku)
        Me.Controls.Add(Me.CmdPocket)
        Me.Controls.Add(Me.CmdPrepare)
        Me.Controls.Add(Me.CmdPlaque)
        Me.Controls.Add(Me.CmdFolder)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tNDF)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "データコンバート"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    ''' <summary>
    ''' These fields are declared WithEvents so handlers can attach through Handles clauses;
    ''' renaming or removing one detaches its handlers without any warning.
    ''' </summary>
    Friend WithEvents tNDF As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CmdFolder As System.Windows.Forms.Button
    Friend WithEvents CmdPlaque As System.Windows.Forms.Button
    Friend WithEvents CmdPrepare As System.Windows.Forms.Button
    Friend WithEvents CmdPocket As System.Windows.Forms.Button
    Friend WithEvents CmdKoku As System.Windows.Forms.Button
    Friend WithEvents CmdPicture As System.Windows.Forms.Button
    Friend WithEvents CmdQuotation As System.Windows.Forms.Button
    Friend WithEvents CmdAll As System.Windows.Forms.Button
    ''' <summary>
    ''' InitializeComponent never sets Minimum or Maximum, so the bar keeps the ProgressBar defaults
    ''' of 0 and 100. Code that reports counts must set Maximum, or scale each value into 0 to 100,
    ''' before assigning Value.
    ''' </summary>
    Friend WithEvents PB As System.Windows.Forms.ProgressBar
    ''' <summary>
    ''' The design-time text "Label2" stays visible until code assigns LblStatus.Text.
    ''' </summary>
    Friend WithEvents LblStatus As System.Windows.Forms.Label
    Friend WithEvents ChkCSV As System.Windows.Forms.CheckBox
    Friend WithEvents CmdKanjyaCheck As System.Windows.Forms.Button
    Friend WithEvents ChkMove As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' The explanatory Label2 is placed directly under this box, at y 395 against this box's y 376.
    ''' Moving ChkThum means moving Label2 with it.
    ''' </summary>
    Friend WithEvents ChkThum As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Label3, at y 439 just below this box's y 420, carries the note for this option. The two
    ''' controls have to move together.
    ''' </summary>
    Friend WithEvents ChkX As System.Windows.Forms.CheckBox
    Friend WithEvents CmdYakujyo As System.Windows.Forms.Button
    Friend WithEvents CmdPam As System.Windows.Forms.Button
    Friend WithEvents CmdLetter As System.Windows.Forms.Button
    Friend WithEvents CmdRisk As System.Windows.Forms.Button
    Friend WithEvents CmdEuro As System.Windows.Forms.Button
    Friend WithEvents CmdHanyo As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    ''' <summary>
    ''' FD is created in InitializeComponent but is never added to Controls or to the components
    ''' container. The components.Dispose call therefore does not release it.
    ''' </summary>
    Friend WithEvents FD As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents CmdKanjyaKbn As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents tName As System.Windows.Forms.TextBox
    ''' <summary>
    ''' tKarute is the only editable patient field. tName and tNDF are ReadOnly, so their text
    ''' changes only from code, never from typing.
    ''' </summary>
    Friend WithEvents tKarute As System.Windows.Forms.TextBox
    ''' <summary>
    ''' This button sits on the same row as tKarute and tName (y 35 to 37), at the same x of 371 as
    ''' CmdFolder on the row above.
    ''' </summary>
    Friend WithEvents CmdKanjya As System.Windows.Forms.Button
    ''' <summary>
    ''' TabIndex 30 puts this box last in the tab order, even though on screen it sits above ChkCSV
    ''' (TabIndex 20, y 332). Tab order therefore does not follow the vertical layout.
    ''' </summary>
    Friend WithEvents ChkError As System.Windows.Forms.CheckBox
End Class
