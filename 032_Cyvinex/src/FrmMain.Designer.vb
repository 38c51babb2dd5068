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
        Me.TxtParent = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.BtnImport = New System.Windows.Forms.Button()
        Me.BtnRef = New System.Windows.Forms.Button()
        Me.TxtDcf = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.BtnRef2 = New System.Windows.Forms.Button()
        Me.FBD = New System.Windows.Forms.FolderBrowserDialog()
        Me.PB = New System.Windows.Forms.ProgressBar()
        Me.SuspendLayout()
        '
        'TxtParent
        '
        Me.TxtParent.Location = New System.Drawing.Point(188, 14)
        Me.TxtParent.Name = "TxtParent"
        Me.TxtParent.Size = New System.Drawing.Size(258, 19)
        Me.TxtParent.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 17)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(170, 12)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "コピー元親フォルダ(患者フォルダ親)"
        '
        'BtnImport
        '
        Me.BtnImport.Location = New System.Drawing.Point(452, 66)
        Me.BtnImport.Name = "BtnImport"
        Me.BtnImport.Size = New System.Drawing.Size(121, 51)
        Me.BtnImport.TabIndex = 4
        Me.BtnImport.Text = "インポート開始"
        Me.BtnImport.UseVisualStyleBackColor = True
        '
        'BtnRef
        '
        Me.BtnRef.Location = New System.Drawing.Point(452, 12)
        Me.BtnRef.Name = "BtnRef"
        Me.BtnRef.Size = New System.Drawing.Size(121, 23)
        Me.BtnRef.TabIndex = 1
        Me.BtnRef.Text = "参照"
        Me.BtnRef.UseVisualStyleBackColor = True
        '
        'TxtDcf
        '
        Me.TxtDcf.Location = New System.Drawing.Point(188, 39)
        Me.TxtDcf.Name = "TxtDcf"
        Me.TxtDcf.Size = New System.Drawing.Size(258, 19)
        Me.TxtDcf.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(75, 42)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(107, 12)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "出力先フォルダ(DCF)"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(16, 123)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(37, 12)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "(注意)"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(16, 142)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(535, 12)
        Me.Label5.TabIndex = 5
        Me.Label5.Text = "・コピー元患者番号フォルダ以外に数字のみのフォルダが含まれている場合、正常に動作しない可能性が" & _
    "あります。"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(16, 159)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(411, 12)
        Me.Label6.TabIndex = 6
        Me.Label6.Text = "・出力先フォルダに同一患者名、同一ファイル名の写真があった場合、上書きされます。"
        '
        'BtnRef2
        '
        Me.BtnRef2.Location = New System.Drawing.Point(452, 37)
        Me.BtnRef2.Name = "BtnRef2"
        Me.BtnRef2.Size = New System.Drawing.Size(121, 23)
        Me.BtnRef2.TabIndex = 3
        Me.BtnRef2.Text = "参照"
        Me.BtnRef2.UseVisualStyleBackColor = True
        '
        'PB
        '
        Me.PB.Location = New System.Drawing.Point(12, 181)
        Me.PB.Name = "PB"
        Me.PB.Size = New System.Drawing.Size(561, 23)
        Me.PB.TabIndex = 7
        '
        'FrmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(585, 219)
        Me.Controls.Add(Me.PB)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.TxtDcf)
        Me.Controls.Add(Me.BtnRef2)
        Me.Controls.Add(Me.BtnRef)
        Me.Controls.Add(Me.BtnImport)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TxtParent)
        Me.Name = "FrmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "達人プラス画像転送"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TxtParent As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents BtnImport As System.Windows.Forms.Button
    Friend WithEvents BtnRef As System.Windows.Forms.Button
    Friend WithEvents TxtDcf As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents BtnRef2 As System.Windows.Forms.Button
    Friend WithEvents FBD As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents PB As System.Windows.Forms.ProgressBar

End Class
