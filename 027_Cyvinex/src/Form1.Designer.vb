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
        Me.tDCF = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tDCFOld = New System.Windows.Forms.TextBox()
        Me.CmdFolder = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.tKOld = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.tMOld = New System.Windows.Forms.TextBox()
        Me.tM = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.tK = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.CmdOK = New System.Windows.Forms.Button()
        Me.FBD = New System.Windows.Forms.FolderBrowserDialog()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'tDCF
        '
        Me.tDCF.Location = New System.Drawing.Point(96, 249)
        Me.tDCF.Name = "tDCF"
        Me.tDCF.ReadOnly = True
        Me.tDCF.Size = New System.Drawing.Size(261, 19)
        Me.tDCF.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 252)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(63, 12)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "DCFフォルダ"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(393, 12)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "移転等でカルテ番号が変わった時に旧番号から新番号へ患者を統合する機能です"
        '
        'tDCFOld
        '
        Me.tDCFOld.Location = New System.Drawing.Point(96, 98)
        Me.tDCFOld.Name = "tDCFOld"
        Me.tDCFOld.Size = New System.Drawing.Size(261, 19)
        Me.tDCFOld.TabIndex = 4
        '
        'CmdFolder
        '
        Me.CmdFolder.Location = New System.Drawing.Point(363, 96)
        Me.CmdFolder.Name = "CmdFolder"
        Me.CmdFolder.Size = New System.Drawing.Size(75, 23)
        Me.CmdFolder.TabIndex = 5
        Me.CmdFolder.Text = "参照"
        Me.CmdFolder.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 101)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(75, 12)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "旧DCFフォルダ"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("MS UI Gothic", 39.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label4.Location = New System.Drawing.Point(176, 168)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(77, 53)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "↓"
        '
        'tKOld
        '
        Me.tKOld.Location = New System.Drawing.Point(96, 123)
        Me.tKOld.Name = "tKOld"
        Me.tKOld.Size = New System.Drawing.Size(108, 19)
        Me.tKOld.TabIndex = 8
        Me.tKOld.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 126)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(57, 12)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "カルテ番号"
        '
        'tMOld
        '
        Me.tMOld.Location = New System.Drawing.Point(210, 123)
        Me.tMOld.Name = "tMOld"
        Me.tMOld.ReadOnly = True
        Me.tMOld.Size = New System.Drawing.Size(147, 19)
        Me.tMOld.TabIndex = 10
        '
        'tM
        '
        Me.tM.Location = New System.Drawing.Point(210, 274)
        Me.tM.Name = "tM"
        Me.tM.ReadOnly = True
        Me.tM.Size = New System.Drawing.Size(147, 19)
        Me.tM.TabIndex = 13
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 277)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(57, 12)
        Me.Label6.TabIndex = 12
        Me.Label6.Text = "カルテ番号"
        '
        'tK
        '
        Me.tK.Location = New System.Drawing.Point(96, 274)
        Me.tK.Name = "tK"
        Me.tK.Size = New System.Drawing.Size(108, 19)
        Me.tK.TabIndex = 11
        Me.tK.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 31)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(261, 12)
        Me.Label7.TabIndex = 14
        Me.Label7.Text = "カルテ番号欄でEnterを押すと患者名が表示されます。"
        '
        'CmdOK
        '
        Me.CmdOK.Location = New System.Drawing.Point(151, 339)
        Me.CmdOK.Name = "CmdOK"
        Me.CmdOK.Size = New System.Drawing.Size(122, 23)
        Me.CmdOK.TabIndex = 15
        Me.CmdOK.Text = "統合処理を開始する"
        Me.CmdOK.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(96, 145)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(125, 12)
        Me.Label8.TabIndex = 16
        Me.Label8.Text = "0埋処理等はされません。"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(456, 390)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.CmdOK)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.tM)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.tK)
        Me.Controls.Add(Me.tMOld)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.tKOld)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.CmdFolder)
        Me.Controls.Add(Me.tDCFOld)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tDCF)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form1"
        Me.Text = "患者統合"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tDCF As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tDCFOld As System.Windows.Forms.TextBox
    Friend WithEvents CmdFolder As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents tKOld As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents tMOld As System.Windows.Forms.TextBox
    Friend WithEvents tM As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents tK As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents CmdOK As System.Windows.Forms.Button
    Friend WithEvents FBD As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents Label8 As System.Windows.Forms.Label

End Class
