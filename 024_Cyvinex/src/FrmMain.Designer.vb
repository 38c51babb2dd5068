<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMain
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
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
        Me.CmdOK = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tEnd = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tStart = New System.Windows.Forms.TextBox()
        Me.PB = New System.Windows.Forms.ProgressBar()
        Me.Chk = New System.Windows.Forms.CheckBox()
        Me.DUCyvinexAPI1 = New MIC.API.DUCyvinexAPI()
        Me.SuspendLayout()
        '
        'CmdOK
        '
        Me.CmdOK.Location = New System.Drawing.Point(318, 168)
        Me.CmdOK.Name = "CmdOK"
        Me.CmdOK.Size = New System.Drawing.Size(75, 23)
        Me.CmdOK.TabIndex = 14
        Me.CmdOK.Text = "開始"
        Me.CmdOK.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(310, 36)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "インポートする患者番号範囲を入力して開始をクリックしてください" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "単一患者の場合は左欄のみに入力してください" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "ル" & _
            "ールに基づきカルテ桁数は合わせますので、「0埋め」は不要です"
        '
        'tEnd
        '
        Me.tEnd.Location = New System.Drawing.Point(154, 61)
        Me.tEnd.Name = "tEnd"
        Me.tEnd.Size = New System.Drawing.Size(111, 19)
        Me.tEnd.TabIndex = 11
        Me.tEnd.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(131, 64)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(17, 12)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "～"
        '
        'tStart
        '
        Me.tStart.Location = New System.Drawing.Point(14, 61)
        Me.tStart.Name = "tStart"
        Me.tStart.Size = New System.Drawing.Size(111, 19)
        Me.tStart.TabIndex = 10
        Me.tStart.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'PB
        '
        Me.PB.Location = New System.Drawing.Point(14, 86)
        Me.PB.Name = "PB"
        Me.PB.Size = New System.Drawing.Size(381, 23)
        Me.PB.TabIndex = 13
        '
        'Chk
        '
        Me.Chk.AutoSize = True
        Me.Chk.Location = New System.Drawing.Point(14, 115)
        Me.Chk.Name = "Chk"
        Me.Chk.Size = New System.Drawing.Size(148, 16)
        Me.Chk.TabIndex = 16
        Me.Chk.Text = "既存データは上書きしない"
        Me.Chk.UseVisualStyleBackColor = True
        '
        'FrmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(405, 203)
        Me.Controls.Add(Me.Chk)
        Me.Controls.Add(Me.CmdOK)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.tEnd)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tStart)
        Me.Controls.Add(Me.PB)
        Me.Name = "FrmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Paletteポケットインポート"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CmdOK As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tEnd As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tStart As System.Windows.Forms.TextBox
    Friend WithEvents PB As System.Windows.Forms.ProgressBar
    Friend WithEvents Chk As System.Windows.Forms.CheckBox
    Friend WithEvents DUCyvinexAPI1 As MIC.API.DUCyvinexAPI

End Class
