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
        Me.Label16 = New System.Windows.Forms.Label()
        Me.CmdReMake = New System.Windows.Forms.Button()
        Me.CmbCloudBackupTime = New System.Windows.Forms.ComboBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.tCBChkNo = New System.Windows.Forms.TextBox()
        Me.ChkCloudBackup = New System.Windows.Forms.CheckBox()
        Me.GroupBox25 = New System.Windows.Forms.GroupBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.tExtention = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CmdAll = New System.Windows.Forms.Button()
        Me.CmdCancel = New System.Windows.Forms.Button()
        Me.CmdSave = New System.Windows.Forms.Button()
        Me.ChkThum = New System.Windows.Forms.CheckBox()
        Me.tDate = New System.Windows.Forms.DateTimePicker()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ChkOld = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ChkExtAll = New System.Windows.Forms.CheckBox()
        Me.GroupBox25.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(277, 53)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(372, 12)
        Me.Label16.TabIndex = 43
        Me.Label16.Text = "サポート契約書に書かれているバックアップ確認番号数字８桁を入力して下さい"
        '
        'CmdReMake
        '
        Me.CmdReMake.Location = New System.Drawing.Point(468, 73)
        Me.CmdReMake.Name = "CmdReMake"
        Me.CmdReMake.Size = New System.Drawing.Size(181, 23)
        Me.CmdReMake.TabIndex = 3
        Me.CmdReMake.Text = "バックアップスケジュールの登録"
        Me.CmdReMake.UseVisualStyleBackColor = True
        '
        'CmbCloudBackupTime
        '
        Me.CmbCloudBackupTime.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbCloudBackupTime.FormattingEnabled = True
        Me.CmbCloudBackupTime.Items.AddRange(New Object() {"1:00", "2:00", "3:00", "4:00", "5:00", "6:00", "7:00", "8:00", "9:00", "10:00", "11:00", "12:00", "13:00", "14:00", "15:00", "16:00", "17:00", "18:00", "19:00", "20:00", "21:00", "22:00", "23:00"})
        Me.CmbCloudBackupTime.Location = New System.Drawing.Point(170, 75)
        Me.CmbCloudBackupTime.Name = "CmbCloudBackupTime"
        Me.CmbCloudBackupTime.Size = New System.Drawing.Size(69, 20)
        Me.CmbCloudBackupTime.TabIndex = 2
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(48, 78)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(53, 12)
        Me.Label14.TabIndex = 39
        Me.Label14.Text = "開始時間"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(48, 53)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(103, 12)
        Me.Label13.TabIndex = 38
        Me.Label13.Text = "バックアップ確認番号"
        '
        'tCBChkNo
        '
        Me.tCBChkNo.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.tCBChkNo.Location = New System.Drawing.Point(170, 50)
        Me.tCBChkNo.Name = "tCBChkNo"
        Me.tCBChkNo.Size = New System.Drawing.Size(100, 19)
        Me.tCBChkNo.TabIndex = 1
        Me.tCBChkNo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ChkCloudBackup
        '
        Me.ChkCloudBackup.AutoSize = True
        Me.ChkCloudBackup.Location = New System.Drawing.Point(12, 12)
        Me.ChkCloudBackup.Name = "ChkCloudBackup"
        Me.ChkCloudBackup.Size = New System.Drawing.Size(419, 16)
        Me.ChkCloudBackup.TabIndex = 0
        Me.ChkCloudBackup.Text = "このPCでクラウドバックアップを使用する（ネットワーク内で一台のPCを指定して下さい）"
        Me.ChkCloudBackup.UseVisualStyleBackColor = True
        '
        'GroupBox25
        '
        Me.GroupBox25.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GroupBox25.Controls.Add(Me.Label11)
        Me.GroupBox25.Location = New System.Drawing.Point(12, 427)
        Me.GroupBox25.Name = "GroupBox25"
        Me.GroupBox25.Size = New System.Drawing.Size(446, 94)
        Me.GroupBox25.TabIndex = 44
        Me.GroupBox25.TabStop = False
        Me.GroupBox25.Text = "クラウドバックアップについて"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(7, 19)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(407, 48)
        Me.Label11.TabIndex = 0
        Me.Label11.Text = "最初の1GBまでは無料にてご利用頂けます。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "以降１0GBごとに定められた金額が課金され、ご" & _
            "利用翌月にご指定の代理店経由にて" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "ご請求させていただきます。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "2015年4月1" & _
            "日現在の金額情報　　毎月800円／10GB（10GB未満切上げ）"
        '
        'tExtention
        '
        Me.tExtention.Font = New System.Drawing.Font("ＭＳ ゴシック", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.tExtention.Location = New System.Drawing.Point(170, 234)
        Me.tExtention.Name = "tExtention"
        Me.tExtention.Size = New System.Drawing.Size(393, 28)
        Me.tExtention.TabIndex = 7
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(49, 237)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(65, 12)
        Me.Label1.TabIndex = 46
        Me.Label1.Text = "対象拡張子"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(168, 322)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(393, 60)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "達人プラス内部で使用するデータは、以下のデータです。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "　データ　.xml  .csv" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "　画像　　.jp" & _
            "g" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "　動画　　.avi" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "その他保存したデータがある場合は、拡張子をカンマ（ , ）で区切って加えてください。"
        '
        'CmdAll
        '
        Me.CmdAll.Location = New System.Drawing.Point(569, 239)
        Me.CmdAll.Name = "CmdAll"
        Me.CmdAll.Size = New System.Drawing.Size(80, 23)
        Me.CmdAll.TabIndex = 8
        Me.CmdAll.Text = "標準に戻す"
        Me.CmdAll.UseVisualStyleBackColor = True
        '
        'CmdCancel
        '
        Me.CmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdCancel.Location = New System.Drawing.Point(574, 498)
        Me.CmdCancel.Name = "CmdCancel"
        Me.CmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.CmdCancel.TabIndex = 13
        Me.CmdCancel.Text = "閉じる"
        Me.CmdCancel.UseVisualStyleBackColor = True
        '
        'CmdSave
        '
        Me.CmdSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdSave.Location = New System.Drawing.Point(468, 405)
        Me.CmdSave.Name = "CmdSave"
        Me.CmdSave.Size = New System.Drawing.Size(181, 23)
        Me.CmdSave.TabIndex = 12
        Me.CmdSave.Text = "バックアップオプションの保存"
        Me.CmdSave.UseVisualStyleBackColor = True
        '
        'ChkThum
        '
        Me.ChkThum.AutoSize = True
        Me.ChkThum.Location = New System.Drawing.Point(171, 268)
        Me.ChkThum.Name = "ChkThum"
        Me.ChkThum.Size = New System.Drawing.Size(333, 16)
        Me.ChkThum.TabIndex = 9
        Me.ChkThum.Text = "Web View契約あり（サムネイル画像もバックアップ対象に加えます）"
        Me.ChkThum.UseVisualStyleBackColor = True
        '
        'tDate
        '
        Me.tDate.Enabled = False
        Me.tDate.Location = New System.Drawing.Point(170, 206)
        Me.tDate.Name = "tDate"
        Me.tDate.Size = New System.Drawing.Size(200, 19)
        Me.tDate.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(48, 185)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(107, 12)
        Me.Label3.TabIndex = 54
        Me.Label3.Text = "古いデータの取り扱い"
        '
        'ChkOld
        '
        Me.ChkOld.AutoSize = True
        Me.ChkOld.Location = New System.Drawing.Point(170, 184)
        Me.ChkOld.Name = "ChkOld"
        Me.ChkOld.Size = New System.Drawing.Size(197, 16)
        Me.ChkOld.TabIndex = 4
        Me.ChkOld.Text = "古いデータをバックアップ対象から外す"
        Me.ChkOld.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(376, 211)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(111, 12)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "更新日を基準にします"
        '
        'ChkExtAll
        '
        Me.ChkExtAll.AutoSize = True
        Me.ChkExtAll.Location = New System.Drawing.Point(170, 290)
        Me.ChkExtAll.Name = "ChkExtAll"
        Me.ChkExtAll.Size = New System.Drawing.Size(205, 16)
        Me.ChkExtAll.TabIndex = 10
        Me.ChkExtAll.Text = "全てのデータをバックアップ対象に加える"
        Me.ChkExtAll.UseVisualStyleBackColor = True
        '
        'FrmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(663, 533)
        Me.Controls.Add(Me.ChkExtAll)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.ChkOld)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.tDate)
        Me.Controls.Add(Me.ChkThum)
        Me.Controls.Add(Me.CmdSave)
        Me.Controls.Add(Me.CmdCancel)
        Me.Controls.Add(Me.CmdAll)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tExtention)
        Me.Controls.Add(Me.GroupBox25)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.CmdReMake)
        Me.Controls.Add(Me.CmbCloudBackupTime)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.tCBChkNo)
        Me.Controls.Add(Me.ChkCloudBackup)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "クラウドバックアップ設定"
        Me.GroupBox25.ResumeLayout(False)
        Me.GroupBox25.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents CmdReMake As System.Windows.Forms.Button
    Friend WithEvents CmbCloudBackupTime As System.Windows.Forms.ComboBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents tCBChkNo As System.Windows.Forms.TextBox
    Friend WithEvents ChkCloudBackup As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox25 As System.Windows.Forms.GroupBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents tExtention As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents CmdAll As System.Windows.Forms.Button
    Friend WithEvents CmdCancel As System.Windows.Forms.Button
    Friend WithEvents CmdSave As System.Windows.Forms.Button
    Friend WithEvents ChkThum As System.Windows.Forms.CheckBox
    Friend WithEvents tDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ChkOld As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ChkExtAll As System.Windows.Forms.CheckBox

End Class
