<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CmdOK = New System.Windows.Forms.Button()
        Me.t4 = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.t3 = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.t2 = New System.Windows.Forms.TextBox()
        Me.t1 = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(45, 26)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(339, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "サンプル商事よりご連絡した16桁のコードを入力後、登録を押してください。"
        '
        'CmdOK
        '
        Me.CmdOK.Location = New System.Drawing.Point(327, 110)
        Me.CmdOK.Name = "CmdOK"
        Me.CmdOK.Size = New System.Drawing.Size(88, 34)
        Me.CmdOK.TabIndex = 1
        Me.CmdOK.Text = "登録"
        Me.CmdOK.UseVisualStyleBackColor = True
        '
        't4
        '
        Me.t4.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.t4.Location = New System.Drawing.Point(303, 69)
        Me.t4.MaxLength = 4
        Me.t4.Name = "t4"
        Me.t4.Size = New System.Drawing.Size(55, 19)
        Me.t4.TabIndex = 24
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.ForeColor = System.Drawing.Color.Black
        Me.Label11.Location = New System.Drawing.Point(286, 72)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(11, 12)
        Me.Label11.TabIndex = 27
        Me.Label11.Text = "-"
        '
        't3
        '
        Me.t3.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.t3.Location = New System.Drawing.Point(225, 69)
        Me.t3.MaxLength = 4
        Me.t3.Name = "t3"
        Me.t3.Size = New System.Drawing.Size(55, 19)
        Me.t3.TabIndex = 23
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.ForeColor = System.Drawing.Color.Black
        Me.Label10.Location = New System.Drawing.Point(208, 72)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(11, 12)
        Me.Label10.TabIndex = 26
        Me.Label10.Text = "-"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.ForeColor = System.Drawing.Color.Black
        Me.Label9.Location = New System.Drawing.Point(130, 72)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(11, 12)
        Me.Label9.TabIndex = 25
        Me.Label9.Text = "-"
        '
        't2
        '
        Me.t2.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.t2.Location = New System.Drawing.Point(147, 69)
        Me.t2.MaxLength = 4
        Me.t2.Name = "t2"
        Me.t2.Size = New System.Drawing.Size(55, 19)
        Me.t2.TabIndex = 22
        '
        't1
        '
        Me.t1.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.t1.Location = New System.Drawing.Point(69, 69)
        Me.t1.MaxLength = 4
        Me.t1.Name = "t1"
        Me.t1.Size = New System.Drawing.Size(55, 19)
        Me.t1.TabIndex = 21
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(427, 156)
        Me.Controls.Add(Me.t4)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.t3)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.t2)
        Me.Controls.Add(Me.t1)
        Me.Controls.Add(Me.CmdOK)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ライセンス延長登録"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CmdOK As System.Windows.Forms.Button
    Friend WithEvents t4 As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents t3 As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents t2 As System.Windows.Forms.TextBox
    Friend WithEvents t1 As System.Windows.Forms.TextBox

End Class
