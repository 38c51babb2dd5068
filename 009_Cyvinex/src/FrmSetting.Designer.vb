<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSetting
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSetting))
        Me.Label1 = New System.Windows.Forms.Label
        Me.CmbCamera = New System.Windows.Forms.ComboBox
        Me.CmbPort = New System.Windows.Forms.ComboBox
        Me.CmbSubType = New System.Windows.Forms.ComboBox
        Me.CmbSize = New System.Windows.Forms.ComboBox
        Me.RbSOn = New System.Windows.Forms.RadioButton
        Me.RbSOff = New System.Windows.Forms.RadioButton
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.RbT30 = New System.Windows.Forms.RadioButton
        Me.RbT15 = New System.Windows.Forms.RadioButton
        Me.RbT5 = New System.Windows.Forms.RadioButton
        Me.RbT10 = New System.Windows.Forms.RadioButton
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.RbCOn = New System.Windows.Forms.RadioButton
        Me.RbCOff = New System.Windows.Forms.RadioButton
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 43)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(30, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "カメラ"
        '
        'CmbCamera
        '
        Me.CmbCamera.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbCamera.FormattingEnabled = True
        Me.CmbCamera.Location = New System.Drawing.Point(112, 40)
        Me.CmbCamera.Margin = New System.Windows.Forms.Padding(3, 10, 3, 3)
        Me.CmbCamera.Name = "CmbCamera"
        Me.CmbCamera.Size = New System.Drawing.Size(170, 20)
        Me.CmbCamera.TabIndex = 1
        '
        'CmbPort
        '
        Me.CmbPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbPort.FormattingEnabled = True
        Me.CmbPort.Location = New System.Drawing.Point(112, 73)
        Me.CmbPort.Margin = New System.Windows.Forms.Padding(3, 10, 3, 3)
        Me.CmbPort.Name = "CmbPort"
        Me.CmbPort.Size = New System.Drawing.Size(170, 20)
        Me.CmbPort.TabIndex = 2
        '
        'CmbSubType
        '
        Me.CmbSubType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbSubType.FormattingEnabled = True
        Me.CmbSubType.Location = New System.Drawing.Point(112, 106)
        Me.CmbSubType.Margin = New System.Windows.Forms.Padding(3, 10, 3, 3)
        Me.CmbSubType.Name = "CmbSubType"
        Me.CmbSubType.Size = New System.Drawing.Size(170, 20)
        Me.CmbSubType.TabIndex = 3
        '
        'CmbSize
        '
        Me.CmbSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbSize.FormattingEnabled = True
        Me.CmbSize.Location = New System.Drawing.Point(112, 139)
        Me.CmbSize.Margin = New System.Windows.Forms.Padding(3, 10, 3, 3)
        Me.CmbSize.Name = "CmbSize"
        Me.CmbSize.Size = New System.Drawing.Size(170, 20)
        Me.CmbSize.TabIndex = 4
        '
        'RbSOn
        '
        Me.RbSOn.AutoSize = True
        Me.RbSOn.Location = New System.Drawing.Point(0, 0)
        Me.RbSOn.Margin = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.RbSOn.Name = "RbSOn"
        Me.RbSOn.Size = New System.Drawing.Size(43, 16)
        Me.RbSOn.TabIndex = 5
        Me.RbSOn.TabStop = True
        Me.RbSOn.Text = "有り"
        Me.RbSOn.UseVisualStyleBackColor = True
        '
        'RbSOff
        '
        Me.RbSOff.AutoSize = True
        Me.RbSOff.Location = New System.Drawing.Point(53, 0)
        Me.RbSOff.Margin = New System.Windows.Forms.Padding(10, 10, 3, 3)
        Me.RbSOff.Name = "RbSOff"
        Me.RbSOff.Size = New System.Drawing.Size(44, 16)
        Me.RbSOff.TabIndex = 6
        Me.RbSOff.TabStop = True
        Me.RbSOff.Text = "無し"
        Me.RbSOff.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.RbSOn)
        Me.Panel1.Controls.Add(Me.RbSOff)
        Me.Panel1.Location = New System.Drawing.Point(112, 172)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(3, 10, 3, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(200, 16)
        Me.Panel1.TabIndex = 7
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.RbT30)
        Me.Panel2.Controls.Add(Me.RbT15)
        Me.Panel2.Controls.Add(Me.RbT5)
        Me.Panel2.Controls.Add(Me.RbT10)
        Me.Panel2.Location = New System.Drawing.Point(112, 201)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(3, 10, 3, 3)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(242, 16)
        Me.Panel2.TabIndex = 8
        '
        'RbT30
        '
        Me.RbT30.AutoSize = True
        Me.RbT30.Location = New System.Drawing.Point(173, 0)
        Me.RbT30.Margin = New System.Windows.Forms.Padding(10, 10, 3, 3)
        Me.RbT30.Name = "RbT30"
        Me.RbT30.Size = New System.Drawing.Size(47, 16)
        Me.RbT30.TabIndex = 8
        Me.RbT30.TabStop = True
        Me.RbT30.Text = "30秒"
        Me.RbT30.UseVisualStyleBackColor = True
        '
        'RbT15
        '
        Me.RbT15.AutoSize = True
        Me.RbT15.Location = New System.Drawing.Point(113, 0)
        Me.RbT15.Margin = New System.Windows.Forms.Padding(10, 10, 3, 3)
        Me.RbT15.Name = "RbT15"
        Me.RbT15.Size = New System.Drawing.Size(47, 16)
        Me.RbT15.TabIndex = 7
        Me.RbT15.TabStop = True
        Me.RbT15.Text = "15秒"
        Me.RbT15.UseVisualStyleBackColor = True
        '
        'RbT5
        '
        Me.RbT5.AutoSize = True
        Me.RbT5.Location = New System.Drawing.Point(0, 0)
        Me.RbT5.Margin = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.RbT5.Name = "RbT5"
        Me.RbT5.Size = New System.Drawing.Size(41, 16)
        Me.RbT5.TabIndex = 5
        Me.RbT5.TabStop = True
        Me.RbT5.Text = "5秒"
        Me.RbT5.UseVisualStyleBackColor = True
        '
        'RbT10
        '
        Me.RbT10.AutoSize = True
        Me.RbT10.Location = New System.Drawing.Point(53, 0)
        Me.RbT10.Margin = New System.Windows.Forms.Padding(10, 10, 3, 3)
        Me.RbT10.Name = "RbT10"
        Me.RbT10.Size = New System.Drawing.Size(47, 16)
        Me.RbT10.TabIndex = 6
        Me.RbT10.TabStop = True
        Me.RbT10.Text = "10秒"
        Me.RbT10.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.RbCOn)
        Me.Panel3.Controls.Add(Me.RbCOff)
        Me.Panel3.Location = New System.Drawing.Point(112, 230)
        Me.Panel3.Margin = New System.Windows.Forms.Padding(3, 10, 3, 3)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(200, 16)
        Me.Panel3.TabIndex = 8
        '
        'RbCOn
        '
        Me.RbCOn.AutoSize = True
        Me.RbCOn.Location = New System.Drawing.Point(0, 0)
        Me.RbCOn.Margin = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.RbCOn.Name = "RbCOn"
        Me.RbCOn.Size = New System.Drawing.Size(43, 16)
        Me.RbCOn.TabIndex = 5
        Me.RbCOn.TabStop = True
        Me.RbCOn.Text = "有り"
        Me.RbCOn.UseVisualStyleBackColor = True
        '
        'RbCOff
        '
        Me.RbCOff.AutoSize = True
        Me.RbCOff.Location = New System.Drawing.Point(53, 0)
        Me.RbCOff.Margin = New System.Windows.Forms.Padding(10, 10, 3, 3)
        Me.RbCOff.Name = "RbCOff"
        Me.RbCOff.Size = New System.Drawing.Size(44, 16)
        Me.RbCOff.TabIndex = 6
        Me.RbCOff.TabStop = True
        Me.RbCOff.Text = "無し"
        Me.RbCOff.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 76)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(33, 12)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "ポート"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 109)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(55, 12)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "フォーマット"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 142)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(34, 12)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "サイズ"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 174)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(60, 12)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "シャッター音"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 203)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(77, 12)
        Me.Label6.TabIndex = 13
        Me.Label6.Text = "自動録画時間"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 232)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(77, 12)
        Me.Label7.TabIndex = 14
        Me.Label7.Text = "録画制限時間"
        '
        'FrmSetting
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(383, 322)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.CmbSize)
        Me.Controls.Add(Me.CmbSubType)
        Me.Controls.Add(Me.CmbPort)
        Me.Controls.Add(Me.CmbCamera)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmSetting"
        Me.Text = "設定"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CmbCamera As System.Windows.Forms.ComboBox
    Friend WithEvents CmbPort As System.Windows.Forms.ComboBox
    Friend WithEvents CmbSubType As System.Windows.Forms.ComboBox
    Friend WithEvents CmbSize As System.Windows.Forms.ComboBox
    Friend WithEvents RbSOn As System.Windows.Forms.RadioButton
    Friend WithEvents RbSOff As System.Windows.Forms.RadioButton
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents RbT5 As System.Windows.Forms.RadioButton
    Friend WithEvents RbT10 As System.Windows.Forms.RadioButton
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents RbCOn As System.Windows.Forms.RadioButton
    Friend WithEvents RbCOff As System.Windows.Forms.RadioButton
    Friend WithEvents RbT30 As System.Windows.Forms.RadioButton
    Friend WithEvents RbT15 As System.Windows.Forms.RadioButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
End Class
