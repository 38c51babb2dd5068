''' <summary>
''' Shows the error log of a long run (parts 004 and 040): the caller puts the text in Txt and
''' shows the form; Close ends it.
''' </summary>
Public Class FrmLog
    Inherits System.Windows.Forms.Form

    Public WithEvents Txt As System.Windows.Forms.TextBox
    Public WithEvents CmdClose As System.Windows.Forms.Button

    Public Sub New()
        Txt = New System.Windows.Forms.TextBox With {.Multiline = True, .ReadOnly = True, .WordWrap = False,
            .ScrollBars = System.Windows.Forms.ScrollBars.Both, .Dock = System.Windows.Forms.DockStyle.Fill}
        CmdClose = New System.Windows.Forms.Button With {.Text = "閉じる", .Dock = System.Windows.Forms.DockStyle.Bottom, .Height = 30}
        Controls.Add(Txt)
        Controls.Add(CmdClose)
        Text = "ログ"
        ClientSize = New System.Drawing.Size(560, 360)
        StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        CancelButton = CmdClose
    End Sub

    Private Sub CmdClose_Click(sender As Object, e As System.EventArgs) Handles CmdClose.Click
        Close()
    End Sub
End Class
