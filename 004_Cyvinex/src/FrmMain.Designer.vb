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
        Me.CmdBackup = New System.Windows.Forms.Button()
        Me.tB = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CmdRestore = New System.Windows.Forms.Button()
        Me.tR = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CmdFB = New System.Windows.Forms.Button()
        Me.ChkA = New System.Windows.Forms.CheckBox()
        Me.CmdFR = New System.Windows.Forms.Button()
        Me.tA = New System.Windows.Forms.TextBox()
        Me.CmdFAB = New System.Windows.Forms.Button()
        Me.CmdSyokika = New System.Windows.Forms.Button()
        Me.CmdN = New System.Windows.Forms.Button()
        Me.Cmd9 = New System.Windows.Forms.Button()
        Me.Cmd10 = New System.Windows.Forms.Button()
        Me.PB = New System.Windows.Forms.ProgressBar()
        Me.CmdKT = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.FSB = New System.Windows.Forms.FolderBrowserDialog()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.CmbTime = New System.Windows.Forms.ComboBox()
        Me.CmdReMake = New System.Windows.Forms.Button()
        Me.ChkWindowOpen = New System.Windows.Forms.CheckBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.CmdClinicalPIC = New System.Windows.Forms.Button()
        Me.CmdCancel = New System.Windows.Forms.Button()
        Me.CmdCPDelete = New System.Windows.Forms.Button()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'CmdBackup
        '
        Me.CmdBackup.Location = New System.Drawing.Point(463, 10)
        Me.CmdBackup.Name = "CmdBackup"
        Me.CmdBackup.Size = New System.Drawing.Size(89, 23)
        Me.CmdBackup.TabIndex = 3
        Me.CmdBackup.Text = "ﾊﾞｯｸｱｯﾌﾟ開始"
        Me.CmdBackup.UseVisualStyleBackColor = True
        '
        'tB
        '
        Me.tB.Location = New System.Drawing.Point(111, 12)
        Me.tB.Name = "tB"
        Me.tB.Size = New System.Drawing.Size(299, 19)
        Me.tB.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(51, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "ﾊﾞｯｸｱｯﾌﾟ"
        '
        'CmdRestore
        '
        Me.CmdRestore.Location = New System.Drawing.Point(463, 35)
        Me.CmdRestore.Name = "CmdRestore"
        Me.CmdRestore.Size = New System.Drawing.Size(89, 23)
        Me.CmdRestore.TabIndex = 7
        Me.CmdRestore.Text = "ﾘｽﾄｱ開始"
        Me.CmdRestore.UseVisualStyleBackColor = True
        '
        'tR
        '
        Me.tR.Location = New System.Drawing.Point(111, 37)
        Me.tR.Name = "tR"
        Me.tR.Size = New System.Drawing.Size(299, 19)
        Me.tR.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(29, 12)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "復元"
        '
        'CmdFB
        '
        Me.CmdFB.Location = New System.Drawing.Point(416, 10)
        Me.CmdFB.Name = "CmdFB"
        Me.CmdFB.Size = New System.Drawing.Size(41, 23)
        Me.CmdFB.TabIndex = 2
        Me.CmdFB.Text = "参照"
        Me.CmdFB.UseVisualStyleBackColor = True
        '
        'ChkA
        '
        Me.ChkA.AutoSize = True
        Me.ChkA.Location = New System.Drawing.Point(12, 384)
        Me.ChkA.Name = "ChkA"
        Me.ChkA.Size = New System.Drawing.Size(94, 16)
        Me.ChkA.TabIndex = 16
        Me.ChkA.Text = "自動ﾊﾞｯｸｱｯﾌﾟ"
        Me.ChkA.UseVisualStyleBackColor = True
        '
        'CmdFR
        '
        Me.CmdFR.Location = New System.Drawing.Point(416, 35)
        Me.CmdFR.Name = "CmdFR"
        Me.CmdFR.Size = New System.Drawing.Size(41, 23)
        Me.CmdFR.TabIndex = 6
        Me.CmdFR.Text = "参照"
        Me.CmdFR.UseVisualStyleBackColor = True
        '
        'tA
        '
        Me.tA.Location = New System.Drawing.Point(112, 382)
        Me.tA.Name = "tA"
        Me.tA.Size = New System.Drawing.Size(299, 19)
        Me.tA.TabIndex = 17
        '
        'CmdFAB
        '
        Me.CmdFAB.Location = New System.Drawing.Point(417, 380)
        Me.CmdFAB.Name = "CmdFAB"
        Me.CmdFAB.Size = New System.Drawing.Size(41, 23)
        Me.CmdFAB.TabIndex = 18
        Me.CmdFAB.Text = "参照"
        Me.CmdFAB.UseVisualStyleBackColor = True
        '
        'CmdSyokika
        '
        Me.CmdSyokika.Location = New System.Drawing.Point(14, 109)
        Me.CmdSyokika.Name = "CmdSyokika"
        Me.CmdSyokika.Size = New System.Drawing.Size(132, 23)
        Me.CmdSyokika.TabIndex = 10
        Me.CmdSyokika.Text = "マスターを残して初期化"
        Me.CmdSyokika.UseVisualStyleBackColor = True
        '
        'CmdN
        '
        Me.CmdN.Location = New System.Drawing.Point(14, 196)
        Me.CmdN.Name = "CmdN"
        Me.CmdN.Size = New System.Drawing.Size(132, 23)
        Me.CmdN.TabIndex = 13
        Me.CmdN.Text = "患者フォルダを数値化"
        Me.CmdN.UseVisualStyleBackColor = True
        '
        'Cmd9
        '
        Me.Cmd9.Location = New System.Drawing.Point(14, 138)
        Me.Cmd9.Name = "Cmd9"
        Me.Cmd9.Size = New System.Drawing.Size(132, 23)
        Me.Cmd9.TabIndex = 11
        Me.Cmd9.Text = "患者フォルダを9桁化"
        Me.Cmd9.UseVisualStyleBackColor = True
        '
        'Cmd10
        '
        Me.Cmd10.Location = New System.Drawing.Point(14, 167)
        Me.Cmd10.Name = "Cmd10"
        Me.Cmd10.Size = New System.Drawing.Size(132, 23)
        Me.Cmd10.TabIndex = 12
        Me.Cmd10.Text = "患者フォルダを10桁化"
        Me.Cmd10.UseVisualStyleBackColor = True
        '
        'PB
        '
        Me.PB.Location = New System.Drawing.Point(12, 311)
        Me.PB.Maximum = 1000
        Me.PB.Name = "PB"
        Me.PB.Size = New System.Drawing.Size(718, 23)
        Me.PB.TabIndex = 15
        Me.PB.Visible = False
        '
        'CmdKT
        '
        Me.CmdKT.Location = New System.Drawing.Point(14, 80)
        Me.CmdKT.Name = "CmdKT"
        Me.CmdKT.Size = New System.Drawing.Size(132, 23)
        Me.CmdKT.TabIndex = 9
        Me.CmdKT.Text = "患者統合"
        Me.CmdKT.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(152, 85)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(586, 12)
        Me.Label3.TabIndex = 18
        Me.Label3.Text = "カルテ番号を間違えて登録してしまった患者を正しい番号へ統合します。統合元の患者データは統合後すべて削除されます。"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(152, 114)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(207, 12)
        Me.Label4.TabIndex = 19
        Me.Label4.Text = "マスタデータを残してデータを初期化します。"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(152, 144)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(279, 12)
        Me.Label5.TabIndex = 20
        Me.Label5.Text = "患者データフォルダを0埋めの9桁へ変換します。（Profit系）"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(152, 172)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(279, 12)
        Me.Label6.TabIndex = 21
        Me.Label6.Text = "患者データフォルダを0埋めの10桁へ変換します。（Fine系）"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(152, 201)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(173, 12)
        Me.Label7.TabIndex = 22
        Me.Label7.Text = "患者データフォルダを数値化します。"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(110, 454)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(345, 24)
        Me.Label9.TabIndex = 21
        Me.Label9.Text = "バックアップを別ソフトウェアで管理する場合は、各種設定の基本設定から" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "バックアップ設定を行ってください"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(110, 416)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(53, 12)
        Me.Label10.TabIndex = 19
        Me.Label10.Text = "開始時間"
        '
        'CmbTime
        '
        Me.CmbTime.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbTime.FormattingEnabled = True
        Me.CmbTime.Items.AddRange(New Object() {"1:00", "2:00", "3:00", "4:00", "5:00", "6:00", "7:00", "8:00", "9:00", "10:00", "11:00", "12:00", "13:00", "14:00", "15:00", "16:00", "17:00", "18:00", "19:00", "20:00", "21:00", "22:00", "23:00"})
        Me.CmbTime.Location = New System.Drawing.Point(169, 413)
        Me.CmbTime.Name = "CmbTime"
        Me.CmbTime.Size = New System.Drawing.Size(69, 20)
        Me.CmbTime.TabIndex = 20
        '
        'CmdReMake
        '
        Me.CmdReMake.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdReMake.Location = New System.Drawing.Point(570, 427)
        Me.CmdReMake.Name = "CmdReMake"
        Me.CmdReMake.Size = New System.Drawing.Size(162, 23)
        Me.CmdReMake.TabIndex = 22
        Me.CmdReMake.Text = "スケジュールの登録・解除"
        Me.CmdReMake.UseVisualStyleBackColor = True
        '
        'ChkWindowOpen
        '
        Me.ChkWindowOpen.AutoSize = True
        Me.ChkWindowOpen.Location = New System.Drawing.Point(558, 26)
        Me.ChkWindowOpen.Name = "ChkWindowOpen"
        Me.ChkWindowOpen.Size = New System.Drawing.Size(124, 16)
        Me.ChkWindowOpen.TabIndex = 8
        Me.ChkWindowOpen.Text = "進行状況を表示する"
        Me.ChkWindowOpen.UseVisualStyleBackColor = True
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(152, 230)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(226, 12)
        Me.Label11.TabIndex = 31
        Me.Label11.Text = "データ復元で失われた検査画像を復元します。"
        '
        'CmdClinicalPIC
        '
        Me.CmdClinicalPIC.Location = New System.Drawing.Point(14, 225)
        Me.CmdClinicalPIC.Name = "CmdClinicalPIC"
        Me.CmdClinicalPIC.Size = New System.Drawing.Size(132, 23)
        Me.CmdClinicalPIC.TabIndex = 14
        Me.CmdClinicalPIC.Text = "検査画像の復元"
        Me.CmdClinicalPIC.UseVisualStyleBackColor = True
        '
        'CmdCancel
        '
        Me.CmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdCancel.Location = New System.Drawing.Point(570, 456)
        Me.CmdCancel.Name = "CmdCancel"
        Me.CmdCancel.Size = New System.Drawing.Size(162, 23)
        Me.CmdCancel.TabIndex = 23
        Me.CmdCancel.Text = "キャンセル"
        Me.CmdCancel.UseVisualStyleBackColor = True
        '
        'CmdCPDelete
        '
        Me.CmdCPDelete.Location = New System.Drawing.Point(14, 254)
        Me.CmdCPDelete.Name = "CmdCPDelete"
        Me.CmdCPDelete.Size = New System.Drawing.Size(132, 23)
        Me.CmdCPDelete.TabIndex = 32
        Me.CmdCPDelete.Text = "検査画像の削除"
        Me.CmdCPDelete.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(152, 259)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(241, 12)
        Me.Label8.TabIndex = 33
        Me.Label8.Text = "データ容量を減らすために検査画像を削除します。"
        '
        'FrmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(752, 501)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.CmdCPDelete)
        Me.Controls.Add(Me.CmdCancel)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.CmdClinicalPIC)
        Me.Controls.Add(Me.ChkWindowOpen)
        Me.Controls.Add(Me.CmdReMake)
        Me.Controls.Add(Me.CmbTime)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.CmdKT)
        Me.Controls.Add(Me.PB)
        Me.Controls.Add(Me.Cmd10)
        Me.Controls.Add(Me.Cmd9)
        Me.Controls.Add(Me.CmdN)
        Me.Controls.Add(Me.CmdSyokika)
        Me.Controls.Add(Me.CmdFAB)
        Me.Controls.Add(Me.tA)
        Me.Controls.Add(Me.CmdFR)
        Me.Controls.Add(Me.ChkA)
        Me.Controls.Add(Me.CmdFB)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.tR)
        Me.Controls.Add(Me.CmdRestore)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tB)
        Me.Controls.Add(Me.CmdBackup)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "データユーティリティー"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CmdBackup As System.Windows.Forms.Button
    Friend WithEvents tB As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CmdRestore As System.Windows.Forms.Button
    Friend WithEvents tR As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents CmdFB As System.Windows.Forms.Button
    Friend WithEvents ChkA As System.Windows.Forms.CheckBox
    Friend WithEvents CmdFR As System.Windows.Forms.Button
    Friend WithEvents tA As System.Windows.Forms.TextBox
    Friend WithEvents CmdFAB As System.Windows.Forms.Button
    Friend WithEvents CmdSyokika As System.Windows.Forms.Button
    Friend WithEvents CmdN As System.Windows.Forms.Button
    Friend WithEvents Cmd9 As System.Windows.Forms.Button
    Friend WithEvents Cmd10 As System.Windows.Forms.Button
    Friend WithEvents PB As System.Windows.Forms.ProgressBar
    Friend WithEvents CmdKT As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents FSB As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents CmbTime As System.Windows.Forms.ComboBox
    Friend WithEvents CmdReMake As System.Windows.Forms.Button
    Friend WithEvents ChkWindowOpen As System.Windows.Forms.CheckBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents CmdClinicalPIC As System.Windows.Forms.Button
    Friend WithEvents CmdCancel As System.Windows.Forms.Button
    Friend WithEvents CmdCPDelete As System.Windows.Forms.Button
    Friend WithEvents Label8 As System.Windows.Forms.Label

End Class
