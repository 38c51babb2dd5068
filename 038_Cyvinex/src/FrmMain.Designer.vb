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
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.CmdNet = New System.Windows.Forms.Button()
        Me.PDialog = New System.Windows.Forms.PrintDialog()
        Me.PD = New System.Drawing.Printing.PrintDocument()
        Me.CmdPrint = New System.Windows.Forms.Button()
        Me.CmdLicense = New System.Windows.Forms.Button()
        Me.SFD = New System.Windows.Forms.SaveFileDialog()
        Me.OFD = New System.Windows.Forms.OpenFileDialog()
        Me.t1 = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.CmdCode = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.QR = New System.Windows.Forms.PictureBox()
        Me.t2 = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.t3 = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.t4 = New System.Windows.Forms.TextBox()
        Me.GroupBox1.SuspendLayout()
        CType(Me.QR, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.ForeColor = System.Drawing.Color.Black
        Me.Label2.Location = New System.Drawing.Point(6, 23)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(298, 24)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "ユーザー登録後発行されるライセンスファイルの登録作業です。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "インターネット，FAXにて登録可能です。"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.ForeColor = System.Drawing.Color.Blue
        Me.GroupBox1.Location = New System.Drawing.Point(10, 371)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(416, 52)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "ライセンス登録とは？"
        '
        'CmdNet
        '
        Me.CmdNet.Location = New System.Drawing.Point(286, 43)
        Me.CmdNet.Name = "CmdNet"
        Me.CmdNet.Size = New System.Drawing.Size(142, 31)
        Me.CmdNet.TabIndex = 0
        Me.CmdNet.Text = "インターネット登録"
        Me.CmdNet.UseVisualStyleBackColor = True
        '
        'PDialog
        '
        Me.PDialog.UseEXDialog = True
        '
        'CmdPrint
        '
        Me.CmdPrint.Location = New System.Drawing.Point(32, 303)
        Me.CmdPrint.Name = "CmdPrint"
        Me.CmdPrint.Size = New System.Drawing.Size(173, 31)
        Me.CmdPrint.TabIndex = 6
        Me.CmdPrint.Text = "ライセンス申請用紙を印刷する"
        Me.CmdPrint.UseVisualStyleBackColor = True
        '
        'CmdLicense
        '
        Me.CmdLicense.Location = New System.Drawing.Point(211, 303)
        Me.CmdLicense.Name = "CmdLicense"
        Me.CmdLicense.Size = New System.Drawing.Size(173, 31)
        Me.CmdLicense.TabIndex = 7
        Me.CmdLicense.Text = "ライセンスファイルを登録する"
        Me.CmdLicense.UseVisualStyleBackColor = True
        '
        'SFD
        '
        Me.SFD.Filter = "activationファイル|*.dat"
        '
        'OFD
        '
        Me.OFD.FileName = "t6result.tprt"
        '
        't1
        '
        Me.t1.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.t1.Location = New System.Drawing.Point(32, 182)
        Me.t1.MaxLength = 4
        Me.t1.Name = "t1"
        Me.t1.Size = New System.Drawing.Size(55, 19)
        Me.t1.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Location = New System.Drawing.Point(32, 167)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(105, 12)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "受付番号を登録する"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.ForeColor = System.Drawing.Color.Black
        Me.Label3.Location = New System.Drawing.Point(8, 23)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(135, 12)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "１．インターネットで登録する"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.ForeColor = System.Drawing.Color.Black
        Me.Label4.Location = New System.Drawing.Point(30, 52)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(234, 12)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "右のインターネット登録ボタンをクリックして下さい。"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.ForeColor = System.Drawing.Color.Black
        Me.Label5.Location = New System.Drawing.Point(8, 97)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(135, 12)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "２．スマートフォンで登録する"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.ForeColor = System.Drawing.Color.Black
        Me.Label6.Location = New System.Drawing.Point(30, 122)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(189, 24)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "右のQRコードより専用サイトへ接続し、" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "受付番号を取得して下さい。"
        '
        'CmdCode
        '
        Me.CmdCode.Location = New System.Drawing.Point(330, 176)
        Me.CmdCode.Name = "CmdCode"
        Me.CmdCode.Size = New System.Drawing.Size(98, 31)
        Me.CmdCode.TabIndex = 5
        Me.CmdCode.Text = "登録"
        Me.CmdCode.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.ForeColor = System.Drawing.Color.Black
        Me.Label7.Location = New System.Drawing.Point(8, 223)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(96, 12)
        Me.Label7.TabIndex = 13
        Me.Label7.Text = "３．FAXで登録する"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.ForeColor = System.Drawing.Color.Black
        Me.Label8.Location = New System.Drawing.Point(30, 253)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(298, 36)
        Me.Label8.TabIndex = 14
        Me.Label8.Text = "ライセンス申請用紙を印刷したものを弊社までFAXして下さい。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "後日、ライセンスファイルをCDにて送付させて頂きます。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "その間は、ご利用いただけません。"
        '
        'QR
        '
        Me.QR.Location = New System.Drawing.Point(466, 23)
        Me.QR.Name = "QR"
        Me.QR.Size = New System.Drawing.Size(400, 400)
        Me.QR.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.QR.TabIndex = 15
        Me.QR.TabStop = False
        '
        't2
        '
        Me.t2.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.t2.Location = New System.Drawing.Point(110, 182)
        Me.t2.MaxLength = 4
        Me.t2.Name = "t2"
        Me.t2.Size = New System.Drawing.Size(55, 19)
        Me.t2.TabIndex = 2
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.ForeColor = System.Drawing.Color.Black
        Me.Label9.Location = New System.Drawing.Point(93, 185)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(11, 12)
        Me.Label9.TabIndex = 17
        Me.Label9.Text = "-"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.ForeColor = System.Drawing.Color.Black
        Me.Label10.Location = New System.Drawing.Point(171, 185)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(11, 12)
        Me.Label10.TabIndex = 18
        Me.Label10.Text = "-"
        '
        't3
        '
        Me.t3.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.t3.Location = New System.Drawing.Point(188, 182)
        Me.t3.MaxLength = 4
        Me.t3.Name = "t3"
        Me.t3.Size = New System.Drawing.Size(55, 19)
        Me.t3.TabIndex = 3
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.ForeColor = System.Drawing.Color.Black
        Me.Label11.Location = New System.Drawing.Point(249, 185)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(11, 12)
        Me.Label11.TabIndex = 20
        Me.Label11.Text = "-"
        '
        't4
        '
        Me.t4.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.t4.Location = New System.Drawing.Point(266, 182)
        Me.t4.MaxLength = 4
        Me.t4.Name = "t4"
        Me.t4.Size = New System.Drawing.Size(55, 19)
        Me.t4.TabIndex = 4
        '
        'FrmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(886, 442)
        Me.Controls.Add(Me.t4)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.t3)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.t2)
        Me.Controls.Add(Me.QR)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.CmdCode)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.t1)
        Me.Controls.Add(Me.CmdLicense)
        Me.Controls.Add(Me.CmdPrint)
        Me.Controls.Add(Me.CmdNet)
        Me.Controls.Add(Me.GroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "FrmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ライセンス登録"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.QR, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents CmdNet As System.Windows.Forms.Button
    Friend WithEvents PDialog As System.Windows.Forms.PrintDialog
    Friend WithEvents PD As System.Drawing.Printing.PrintDocument
    Friend WithEvents CmdPrint As System.Windows.Forms.Button
    Friend WithEvents CmdLicense As System.Windows.Forms.Button
    Friend WithEvents SFD As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OFD As System.Windows.Forms.OpenFileDialog
    Friend WithEvents t1 As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents CmdCode As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents QR As System.Windows.Forms.PictureBox
    Friend WithEvents t2 As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents t3 As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents t4 As System.Windows.Forms.TextBox

End Class
