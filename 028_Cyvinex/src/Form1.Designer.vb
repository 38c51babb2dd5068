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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.OFD = New System.Windows.Forms.OpenFileDialog()
        Me.CmdStart = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CmdFolder = New System.Windows.Forms.Button()
        Me.tFolder = New System.Windows.Forms.TextBox()
        Me.CmdFile = New System.Windows.Forms.Button()
        Me.tFile = New System.Windows.Forms.TextBox()
        Me.FBD = New System.Windows.Forms.FolderBrowserDialog()
        Me.PB2 = New System.Windows.Forms.ProgressBar()
        Me.PB1 = New System.Windows.Forms.ProgressBar()
        Me.ChkKanjya = New System.Windows.Forms.CheckBox()
        Me.CmdOnly1 = New System.Windows.Forms.Button()
        Me.tShikiichi = New System.Windows.Forms.TextBox()
        Me.tOnly1 = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ChkHistogramEqualizeCommand = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Cmd1 = New System.Windows.Forms.Button()
        Me.t1 = New System.Windows.Forms.TextBox()
        Me.tOnly2 = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'OFD
        '
        Me.OFD.Filter = "MDBファイル|*.mdb"
        Me.OFD.InitialDirectory = "C:\"
        '
        'CmdStart
        '
        Me.CmdStart.Location = New System.Drawing.Point(424, 318)
        Me.CmdStart.Name = "CmdStart"
        Me.CmdStart.Size = New System.Drawing.Size(75, 26)
        Me.CmdStart.TabIndex = 11
        Me.CmdStart.Text = "開始"
        Me.CmdStart.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(26, 68)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 12)
        Me.Label2.TabIndex = 15
        Me.Label2.Text = "画像フォルダ"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(26, 21)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(64, 12)
        Me.Label1.TabIndex = 14
        Me.Label1.Text = "MDBファイル"
        '
        'CmdFolder
        '
        Me.CmdFolder.Location = New System.Drawing.Point(424, 81)
        Me.CmdFolder.Name = "CmdFolder"
        Me.CmdFolder.Size = New System.Drawing.Size(75, 23)
        Me.CmdFolder.TabIndex = 3
        Me.CmdFolder.Text = "参照"
        Me.CmdFolder.UseVisualStyleBackColor = True
        '
        'tFolder
        '
        Me.tFolder.Location = New System.Drawing.Point(26, 83)
        Me.tFolder.Name = "tFolder"
        Me.tFolder.Size = New System.Drawing.Size(392, 19)
        Me.tFolder.TabIndex = 2
        '
        'CmdFile
        '
        Me.CmdFile.Location = New System.Drawing.Point(424, 34)
        Me.CmdFile.Name = "CmdFile"
        Me.CmdFile.Size = New System.Drawing.Size(75, 23)
        Me.CmdFile.TabIndex = 1
        Me.CmdFile.Text = "参照"
        Me.CmdFile.UseVisualStyleBackColor = True
        '
        'tFile
        '
        Me.tFile.Location = New System.Drawing.Point(26, 36)
        Me.tFile.Name = "tFile"
        Me.tFile.Size = New System.Drawing.Size(392, 19)
        Me.tFile.TabIndex = 0
        '
        'FBD
        '
        Me.FBD.SelectedPath = "C:\"
        '
        'PB2
        '
        Me.PB2.Location = New System.Drawing.Point(26, 280)
        Me.PB2.Name = "PB2"
        Me.PB2.Size = New System.Drawing.Size(473, 23)
        Me.PB2.TabIndex = 19
        '
        'PB1
        '
        Me.PB1.Location = New System.Drawing.Point(26, 251)
        Me.PB1.Name = "PB1"
        Me.PB1.Size = New System.Drawing.Size(473, 23)
        Me.PB1.TabIndex = 18
        '
        'ChkKanjya
        '
        Me.ChkKanjya.AutoSize = True
        Me.ChkKanjya.Location = New System.Drawing.Point(26, 229)
        Me.ChkKanjya.Name = "ChkKanjya"
        Me.ChkKanjya.Size = New System.Drawing.Size(124, 16)
        Me.ChkKanjya.TabIndex = 17
        Me.ChkKanjya.Text = "患者情報を作成する"
        Me.ChkKanjya.UseVisualStyleBackColor = True
        '
        'CmdOnly1
        '
        Me.CmdOnly1.Location = New System.Drawing.Point(277, 305)
        Me.CmdOnly1.Name = "CmdOnly1"
        Me.CmdOnly1.Size = New System.Drawing.Size(75, 26)
        Me.CmdOnly1.TabIndex = 10
        Me.CmdOnly1.Text = "開始"
        Me.CmdOnly1.UseVisualStyleBackColor = True
        '
        'tShikiichi
        '
        Me.tShikiichi.Location = New System.Drawing.Point(59, 170)
        Me.tShikiichi.Name = "tShikiichi"
        Me.tShikiichi.Size = New System.Drawing.Size(62, 19)
        Me.tShikiichi.TabIndex = 6
        Me.tShikiichi.Text = "0.05"
        '
        'tOnly1
        '
        Me.tOnly1.Location = New System.Drawing.Point(128, 309)
        Me.tOnly1.Name = "tOnly1"
        Me.tOnly1.Size = New System.Drawing.Size(49, 19)
        Me.tOnly1.TabIndex = 8
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(24, 173)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(29, 12)
        Me.Label3.TabIndex = 23
        Me.Label3.Text = "閾値"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(24, 312)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(98, 12)
        Me.Label4.TabIndex = 24
        Me.Label4.Text = "特定番号コンバート"
        '
        'ChkHistogramEqualizeCommand
        '
        Me.ChkHistogramEqualizeCommand.AutoSize = True
        Me.ChkHistogramEqualizeCommand.Location = New System.Drawing.Point(128, 172)
        Me.ChkHistogramEqualizeCommand.Name = "ChkHistogramEqualizeCommand"
        Me.ChkHistogramEqualizeCommand.Size = New System.Drawing.Size(113, 16)
        Me.ChkHistogramEqualizeCommand.TabIndex = 7
        Me.ChkHistogramEqualizeCommand.Text = "画像の平滑化する"
        Me.ChkHistogramEqualizeCommand.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(24, 115)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(133, 12)
        Me.Label5.TabIndex = 28
        Me.Label5.Text = "特定コンバート保存フォルダ"
        '
        'Cmd1
        '
        Me.Cmd1.Location = New System.Drawing.Point(422, 128)
        Me.Cmd1.Name = "Cmd1"
        Me.Cmd1.Size = New System.Drawing.Size(75, 23)
        Me.Cmd1.TabIndex = 5
        Me.Cmd1.Text = "参照"
        Me.Cmd1.UseVisualStyleBackColor = True
        '
        't1
        '
        Me.t1.Location = New System.Drawing.Point(24, 130)
        Me.t1.Name = "t1"
        Me.t1.Size = New System.Drawing.Size(392, 19)
        Me.t1.TabIndex = 4
        '
        'tOnly2
        '
        Me.tOnly2.Location = New System.Drawing.Point(206, 309)
        Me.tOnly2.Name = "tOnly2"
        Me.tOnly2.Size = New System.Drawing.Size(49, 19)
        Me.tOnly2.TabIndex = 9
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(183, 312)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(17, 12)
        Me.Label6.TabIndex = 30
        Me.Label6.Text = "～"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(524, 347)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.tOnly2)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Cmd1)
        Me.Controls.Add(Me.t1)
        Me.Controls.Add(Me.ChkHistogramEqualizeCommand)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.tOnly1)
        Me.Controls.Add(Me.tShikiichi)
        Me.Controls.Add(Me.CmdOnly1)
        Me.Controls.Add(Me.CmdStart)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.CmdFolder)
        Me.Controls.Add(Me.tFolder)
        Me.Controls.Add(Me.CmdFile)
        Me.Controls.Add(Me.tFile)
        Me.Controls.Add(Me.PB2)
        Me.Controls.Add(Me.PB1)
        Me.Controls.Add(Me.ChkKanjya)
        Me.Name = "Form1"
        Me.Text = "Panoramicコンバート"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OFD As System.Windows.Forms.OpenFileDialog
    Friend WithEvents CmdStart As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CmdFolder As System.Windows.Forms.Button
    Friend WithEvents tFolder As System.Windows.Forms.TextBox
    Friend WithEvents CmdFile As System.Windows.Forms.Button
    Friend WithEvents tFile As System.Windows.Forms.TextBox
    Friend WithEvents FBD As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents PB2 As System.Windows.Forms.ProgressBar
    Friend WithEvents PB1 As System.Windows.Forms.ProgressBar
    Friend WithEvents ChkKanjya As System.Windows.Forms.CheckBox
    Friend WithEvents CmdOnly1 As System.Windows.Forms.Button
    Friend WithEvents tShikiichi As System.Windows.Forms.TextBox
    Friend WithEvents tOnly1 As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ChkHistogramEqualizeCommand As System.Windows.Forms.CheckBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Cmd1 As System.Windows.Forms.Button
    Friend WithEvents t1 As System.Windows.Forms.TextBox
    Friend WithEvents tOnly2 As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label

End Class
