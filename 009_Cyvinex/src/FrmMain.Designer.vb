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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMain))
        Me.SpM = New System.Windows.Forms.SplitContainer()
        Me.Sp1 = New System.Windows.Forms.SplitContainer()
        Me.tKanjya = New System.Windows.Forms.Label()
        Me.PnlHeader = New System.Windows.Forms.Panel()
        Me.CmdClose = New System.Windows.Forms.Button()
        Me.CmdCapture = New System.Windows.Forms.Button()
        Me.CmdAutoRec = New System.Windows.Forms.Button()
        Me.CmdRec = New System.Windows.Forms.Button()
        Me.CmdVideo = New System.Windows.Forms.Button()
        Me.CmdSetting = New System.Windows.Forms.Button()
        Me.CmdC1 = New System.Windows.Forms.Button()
        Me.Sp2 = New System.Windows.Forms.SplitContainer()
        Me.Ril = New Leadtools.WinForms.RasterImageList()
        Me.CM = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CmdDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.Sp3 = New System.Windows.Forms.SplitContainer()
        Me.Riv = New Leadtools.WinForms.RasterImageViewer()
        Me.TB = New System.Windows.Forms.TrackBar()
        CType(Me.SpM, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SpM.Panel1.SuspendLayout()
        Me.SpM.Panel2.SuspendLayout()
        Me.SpM.SuspendLayout()
        CType(Me.Sp1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Sp1.Panel1.SuspendLayout()
        Me.Sp1.Panel2.SuspendLayout()
        Me.Sp1.SuspendLayout()
        Me.PnlHeader.SuspendLayout()
        CType(Me.Sp2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Sp2.Panel1.SuspendLayout()
        Me.Sp2.Panel2.SuspendLayout()
        Me.Sp2.SuspendLayout()
        Me.CM.SuspendLayout()
        CType(Me.Sp3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Sp3.Panel1.SuspendLayout()
        Me.Sp3.Panel2.SuspendLayout()
        Me.Sp3.SuspendLayout()
        CType(Me.TB, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SpM
        '
        Me.SpM.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpM.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SpM.IsSplitterFixed = True
        Me.SpM.Location = New System.Drawing.Point(0, 0)
        Me.SpM.Name = "SpM"
        Me.SpM.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SpM.Panel1
        '
        Me.SpM.Panel1.Controls.Add(Me.Sp1)
        '
        'SpM.Panel2
        '
        Me.SpM.Panel2.Controls.Add(Me.Sp2)
        Me.SpM.Size = New System.Drawing.Size(860, 562)
        Me.SpM.SplitterDistance = 100
        Me.SpM.TabIndex = 0
        '
        'Sp1
        '
        Me.Sp1.BackColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(57, Byte), Integer), CType(CType(71, Byte), Integer))
        Me.Sp1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Sp1.IsSplitterFixed = True
        Me.Sp1.Location = New System.Drawing.Point(0, 0)
        Me.Sp1.Name = "Sp1"
        Me.Sp1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'Sp1.Panel1
        '
        Me.Sp1.Panel1.Controls.Add(Me.tKanjya)
        '
        'Sp1.Panel2
        '
        Me.Sp1.Panel2.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(196, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.Sp1.Panel2.Controls.Add(Me.PnlHeader)
        Me.Sp1.Size = New System.Drawing.Size(860, 100)
        Me.Sp1.SplitterDistance = 36
        Me.Sp1.SplitterWidth = 1
        Me.Sp1.TabIndex = 0
        '
        'tKanjya
        '
        Me.tKanjya.AutoSize = True
        Me.tKanjya.Font = New System.Drawing.Font("Meiryo UI", 12.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.tKanjya.ForeColor = System.Drawing.Color.White
        Me.tKanjya.Location = New System.Drawing.Point(12, 9)
        Me.tKanjya.Name = "tKanjya"
        Me.tKanjya.Size = New System.Drawing.Size(64, 22)
        Me.tKanjya.TabIndex = 0
        Me.tKanjya.Text = "Label1"
        '
        'PnlHeader
        '
        Me.PnlHeader.Controls.Add(Me.CmdClose)
        Me.PnlHeader.Controls.Add(Me.CmdCapture)
        Me.PnlHeader.Controls.Add(Me.CmdAutoRec)
        Me.PnlHeader.Controls.Add(Me.CmdRec)
        Me.PnlHeader.Controls.Add(Me.CmdVideo)
        Me.PnlHeader.Controls.Add(Me.CmdSetting)
        Me.PnlHeader.Controls.Add(Me.CmdC1)
        Me.PnlHeader.Location = New System.Drawing.Point(159, 0)
        Me.PnlHeader.Name = "PnlHeader"
        Me.PnlHeader.Size = New System.Drawing.Size(560, 61)
        Me.PnlHeader.TabIndex = 0
        '
        'CmdClose
        '
        Me.CmdClose.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(196, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.CmdClose.ForeColor = System.Drawing.Color.White
        Me.CmdClose.Image = My.Resources.Resources.nav_close
        Me.CmdClose.Location = New System.Drawing.Point(480, 0)
        Me.CmdClose.Margin = New System.Windows.Forms.Padding(0)
        Me.CmdClose.Name = "CmdClose"
        Me.CmdClose.Size = New System.Drawing.Size(80, 60)
        Me.CmdClose.TabIndex = 6
        Me.CmdClose.Text = "閉じる"
        Me.CmdClose.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.CmdClose.UseVisualStyleBackColor = False
        '
        'CmdCapture
        '
        Me.CmdCapture.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(196, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.CmdCapture.ForeColor = System.Drawing.Color.White
        Me.CmdCapture.Image = My.Resources.Resources.nav_camera
        Me.CmdCapture.Location = New System.Drawing.Point(400, 0)
        Me.CmdCapture.Margin = New System.Windows.Forms.Padding(0)
        Me.CmdCapture.Name = "CmdCapture"
        Me.CmdCapture.Size = New System.Drawing.Size(80, 60)
        Me.CmdCapture.TabIndex = 5
        Me.CmdCapture.Text = "静止画取得"
        Me.CmdCapture.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.CmdCapture.UseVisualStyleBackColor = False
        '
        'CmdAutoRec
        '
        Me.CmdAutoRec.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(196, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.CmdAutoRec.ForeColor = System.Drawing.Color.White
        Me.CmdAutoRec.Image = My.Resources.Resources.nav_videoauto
        Me.CmdAutoRec.Location = New System.Drawing.Point(320, 0)
        Me.CmdAutoRec.Margin = New System.Windows.Forms.Padding(0)
        Me.CmdAutoRec.Name = "CmdAutoRec"
        Me.CmdAutoRec.Size = New System.Drawing.Size(80, 60)
        Me.CmdAutoRec.TabIndex = 4
        Me.CmdAutoRec.Text = "自動録画"
        Me.CmdAutoRec.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.CmdAutoRec.UseVisualStyleBackColor = False
        '
        'CmdRec
        '
        Me.CmdRec.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(196, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.CmdRec.ForeColor = System.Drawing.Color.White
        Me.CmdRec.Image = My.Resources.Resources.nav_video
        Me.CmdRec.Location = New System.Drawing.Point(240, 0)
        Me.CmdRec.Margin = New System.Windows.Forms.Padding(0)
        Me.CmdRec.Name = "CmdRec"
        Me.CmdRec.Size = New System.Drawing.Size(80, 60)
        Me.CmdRec.TabIndex = 3
        Me.CmdRec.Text = "録画"
        Me.CmdRec.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.CmdRec.UseVisualStyleBackColor = False
        '
        'CmdVideo
        '
        Me.CmdVideo.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(196, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.CmdVideo.ForeColor = System.Drawing.Color.White
        Me.CmdVideo.Image = My.Resources.Resources.nav_mode
        Me.CmdVideo.Location = New System.Drawing.Point(160, 0)
        Me.CmdVideo.Name = "CmdVideo"
        Me.CmdVideo.Size = New System.Drawing.Size(80, 60)
        Me.CmdVideo.TabIndex = 2
        Me.CmdVideo.Text = "撮影モード"
        Me.CmdVideo.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.CmdVideo.UseVisualStyleBackColor = False
        '
        'CmdSetting
        '
        Me.CmdSetting.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(196, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.CmdSetting.ForeColor = System.Drawing.Color.White
        Me.CmdSetting.Image = My.Resources.Resources.nav_videotune
        Me.CmdSetting.Location = New System.Drawing.Point(80, 0)
        Me.CmdSetting.Name = "CmdSetting"
        Me.CmdSetting.Size = New System.Drawing.Size(80, 60)
        Me.CmdSetting.TabIndex = 1
        Me.CmdSetting.Text = "ビデオ設定"
        Me.CmdSetting.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.CmdSetting.UseVisualStyleBackColor = False
        '
        'CmdC1
        '
        Me.CmdC1.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(196, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.CmdC1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.CmdC1.ForeColor = System.Drawing.Color.White
        Me.CmdC1.Image = My.Resources.Resources.nav_ch1
        Me.CmdC1.Location = New System.Drawing.Point(0, 0)
        Me.CmdC1.Margin = New System.Windows.Forms.Padding(0)
        Me.CmdC1.Name = "CmdC1"
        Me.CmdC1.Size = New System.Drawing.Size(80, 60)
        Me.CmdC1.TabIndex = 0
        Me.CmdC1.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.CmdC1.UseVisualStyleBackColor = False
        '
        'Sp2
        '
        Me.Sp2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Sp2.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.Sp2.IsSplitterFixed = True
        Me.Sp2.Location = New System.Drawing.Point(0, 0)
        Me.Sp2.Name = "Sp2"
        '
        'Sp2.Panel1
        '
        Me.Sp2.Panel1.Controls.Add(Me.Ril)
        '
        'Sp2.Panel2
        '
        Me.Sp2.Panel2.Controls.Add(Me.Sp3)
        Me.Sp2.Size = New System.Drawing.Size(860, 458)
        Me.Sp2.SplitterDistance = 410
        Me.Sp2.TabIndex = 0
        '
        'Ril
        '
        Me.Ril.BackColor = System.Drawing.Color.FromArgb(CType(CType(249, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(237, Byte), Integer))
        Me.Ril.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Ril.ContextMenuStrip = Me.CM
        Me.Ril.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Ril.ItemBackColor = System.Drawing.Color.White
        Me.Ril.ItemImageSize = New System.Drawing.Size(150, 120)
        Me.Ril.ItemSelectedBackColor = System.Drawing.Color.FromArgb(CType(CType(85, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.Ril.ItemSize = New System.Drawing.Size(184, 150)
        Me.Ril.ItemSpacingSize = New System.Drawing.Size(10, 10)
        Me.Ril.Location = New System.Drawing.Point(0, 0)
        Me.Ril.Name = "Ril"
        Me.Ril.Size = New System.Drawing.Size(410, 458)
        Me.Ril.TabIndex = 0
        '
        'CM
        '
        Me.CM.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CmdDelete})
        Me.CM.Name = "CM"
        Me.CM.Size = New System.Drawing.Size(118, 26)
        '
        'CmdDelete
        '
        Me.CmdDelete.Name = "CmdDelete"
        Me.CmdDelete.Size = New System.Drawing.Size(117, 22)
        Me.CmdDelete.Text = "削除(&D)"
        '
        'Sp3
        '
        Me.Sp3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Sp3.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.Sp3.IsSplitterFixed = True
        Me.Sp3.Location = New System.Drawing.Point(0, 0)
        Me.Sp3.Name = "Sp3"
        Me.Sp3.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'Sp3.Panel1
        '
        Me.Sp3.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(249, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(237, Byte), Integer))
        Me.Sp3.Panel1.Controls.Add(Me.Riv)
        '
        'Sp3.Panel2
        '
        Me.Sp3.Panel2.Controls.Add(Me.TB)
        Me.Sp3.Panel2MinSize = 45
        Me.Sp3.Size = New System.Drawing.Size(446, 458)
        Me.Sp3.SplitterDistance = 412
        Me.Sp3.SplitterWidth = 1
        Me.Sp3.TabIndex = 0
        '
        'Riv
        '
        Me.Riv.BackColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(57, Byte), Integer), CType(CType(71, Byte), Integer))
        Me.Riv.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Riv.HorizontalAlignMode = Leadtools.RasterPaintAlignMode.Center
        Me.Riv.Location = New System.Drawing.Point(149, 96)
        Me.Riv.Name = "Riv"
        Me.Riv.Size = New System.Drawing.Size(120, 120)
        Me.Riv.SizeMode = Leadtools.RasterPaintSizeMode.FitAlways
        Me.Riv.TabIndex = 0
        Me.Riv.VerticalAlignMode = Leadtools.RasterPaintAlignMode.Center
        '
        'TB
        '
        Me.TB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TB.LargeChange = 500
        Me.TB.Location = New System.Drawing.Point(0, 0)
        Me.TB.Maximum = 10000
        Me.TB.Name = "TB"
        Me.TB.Size = New System.Drawing.Size(446, 45)
        Me.TB.TabIndex = 0
        '
        'FrmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(860, 562)
        Me.Controls.Add(Me.SpM)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "FrmMain"
        Me.Text = "動画撮影"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.SpM.Panel1.ResumeLayout(False)
        Me.SpM.Panel2.ResumeLayout(False)
        CType(Me.SpM, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SpM.ResumeLayout(False)
        Me.Sp1.Panel1.ResumeLayout(False)
        Me.Sp1.Panel1.PerformLayout()
        Me.Sp1.Panel2.ResumeLayout(False)
        CType(Me.Sp1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Sp1.ResumeLayout(False)
        Me.PnlHeader.ResumeLayout(False)
        Me.Sp2.Panel1.ResumeLayout(False)
        Me.Sp2.Panel2.ResumeLayout(False)
        CType(Me.Sp2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Sp2.ResumeLayout(False)
        Me.CM.ResumeLayout(False)
        Me.Sp3.Panel1.ResumeLayout(False)
        Me.Sp3.Panel2.ResumeLayout(False)
        Me.Sp3.Panel2.PerformLayout()
        CType(Me.Sp3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Sp3.ResumeLayout(False)
        CType(Me.TB, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SpM As System.Windows.Forms.SplitContainer
    Friend WithEvents PnlHeader As System.Windows.Forms.Panel
    Friend WithEvents Sp1 As System.Windows.Forms.SplitContainer
    Friend WithEvents CmdC1 As System.Windows.Forms.Button
    Friend WithEvents CmdSetting As System.Windows.Forms.Button
    Friend WithEvents CmdVideo As System.Windows.Forms.Button
    Friend WithEvents CmdRec As System.Windows.Forms.Button
    Friend WithEvents CmdAutoRec As System.Windows.Forms.Button
    Friend WithEvents CmdCapture As System.Windows.Forms.Button
    Friend WithEvents CmdClose As System.Windows.Forms.Button
    Friend WithEvents Sp2 As System.Windows.Forms.SplitContainer
    Friend WithEvents Ril As Leadtools.WinForms.RasterImageList
    Friend WithEvents Riv As Leadtools.WinForms.RasterImageViewer
    Friend WithEvents tKanjya As System.Windows.Forms.Label
    Friend WithEvents TB As System.Windows.Forms.TrackBar
    Friend WithEvents Sp3 As System.Windows.Forms.SplitContainer
    Friend WithEvents CM As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CmdDelete As System.Windows.Forms.ToolStripMenuItem

End Class
