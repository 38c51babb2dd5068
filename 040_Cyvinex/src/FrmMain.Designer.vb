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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMain))
        Me.ts = New System.Windows.Forms.TextBox
        Me.te = New System.Windows.Forms.TextBox
        Me.Cmbbitrate = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.CmdOK = New System.Windows.Forms.Button
        Me.CmdCancel = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.ChkAll = New System.Windows.Forms.CheckBox
        Me.PB1 = New System.Windows.Forms.ProgressBar
        Me.PB2 = New System.Windows.Forms.ProgressBar
        Me.CmdStd = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'ts
        '
        Me.ts.Location = New System.Drawing.Point(92, 45)
        Me.ts.Name = "ts"
        Me.ts.Size = New System.Drawing.Size(69, 19)
        Me.ts.TabIndex = 0
        Me.ts.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'te
        '
        Me.te.Location = New System.Drawing.Point(198, 45)
        Me.te.Name = "te"
        Me.te.Size = New System.Drawing.Size(69, 19)
        Me.te.TabIndex = 1
        Me.te.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Cmbbitrate
        '
        Me.Cmbbitrate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Cmbbitrate.FormattingEnabled = True
        Me.Cmbbitrate.Items.AddRange(New Object() {"1000kbps", "2000kbps", "4000kbps", "8000kbps"})
        Me.Cmbbitrate.Location = New System.Drawing.Point(92, 80)
        Me.Cmbbitrate.Name = "Cmbbitrate"
        Me.Cmbbitrate.Size = New System.Drawing.Size(121, 20)
        Me.Cmbbitrate.TabIndex = 128
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(15, 83)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(55, 12)
        Me.Label1.TabIndex = 127
        Me.Label1.Text = "ビットレート"
        '
        'CmdOK
        '
        Me.CmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdOK.Location = New System.Drawing.Point(170, 205)
        Me.CmdOK.Name = "CmdOK"
        Me.CmdOK.Size = New System.Drawing.Size(75, 23)
        Me.CmdOK.TabIndex = 129
        Me.CmdOK.Text = "開始"
        Me.CmdOK.UseVisualStyleBackColor = True
        '
        'CmdCancel
        '
        Me.CmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdCancel.Location = New System.Drawing.Point(251, 205)
        Me.CmdCancel.Name = "CmdCancel"
        Me.CmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.CmdCancel.TabIndex = 130
        Me.CmdCancel.Text = "キャンセル"
        Me.CmdCancel.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(15, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(57, 12)
        Me.Label2.TabIndex = 131
        Me.Label2.Text = "カルテ番号"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(171, 48)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(17, 12)
        Me.Label3.TabIndex = 132
        Me.Label3.Text = "～"
        '
        'ChkAll
        '
        Me.ChkAll.AutoSize = True
        Me.ChkAll.Location = New System.Drawing.Point(92, 23)
        Me.ChkAll.Name = "ChkAll"
        Me.ChkAll.Size = New System.Drawing.Size(60, 16)
        Me.ChkAll.TabIndex = 133
        Me.ChkAll.Text = "全患者"
        Me.ChkAll.UseVisualStyleBackColor = True
        '
        'PB1
        '
        Me.PB1.Location = New System.Drawing.Point(17, 130)
        Me.PB1.Name = "PB1"
        Me.PB1.Size = New System.Drawing.Size(309, 23)
        Me.PB1.TabIndex = 134
        '
        'PB2
        '
        Me.PB2.Location = New System.Drawing.Point(17, 159)
        Me.PB2.Name = "PB2"
        Me.PB2.Size = New System.Drawing.Size(309, 23)
        Me.PB2.TabIndex = 135
        '
        'CmdStd
        '
        Me.CmdStd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdStd.Location = New System.Drawing.Point(17, 205)
        Me.CmdStd.Name = "CmdStd"
        Me.CmdStd.Size = New System.Drawing.Size(102, 23)
        Me.CmdStd.TabIndex = 136
        Me.CmdStd.Text = "標準ビデオ切替"
        Me.CmdStd.UseVisualStyleBackColor = True
        '
        'FrmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(338, 240)
        Me.Controls.Add(Me.CmdStd)
        Me.Controls.Add(Me.PB2)
        Me.Controls.Add(Me.PB1)
        Me.Controls.Add(Me.ChkAll)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.CmdCancel)
        Me.Controls.Add(Me.CmdOK)
        Me.Controls.Add(Me.Cmbbitrate)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.te)
        Me.Controls.Add(Me.ts)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ビデオコンバート"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ts As System.Windows.Forms.TextBox
    Friend WithEvents te As System.Windows.Forms.TextBox
    Friend WithEvents Cmbbitrate As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CmdOK As System.Windows.Forms.Button
    Friend WithEvents CmdCancel As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ChkAll As System.Windows.Forms.CheckBox
    Friend WithEvents PB1 As System.Windows.Forms.ProgressBar
    Friend WithEvents PB2 As System.Windows.Forms.ProgressBar
    Friend WithEvents CmdStd As System.Windows.Forms.Button
End Class
