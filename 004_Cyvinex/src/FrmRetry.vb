''' <summary>
''' Shown by FrmMain's "-c" run when the backup drive (NorretraBackUpDrive) cannot be reached: Retry
''' looks for the drive again and, once it is there, writes HN.ini [DATA] LNG_DATA=0 in the common
''' folder as "-c" does; Cancel leaves HN.ini as it is.
''' </summary>
Public Class FrmRetry
    Inherits Form

    Public Property BackupFolder As String
    Public Property CommonFolder As String

    Friend WithEvents LblMsg As Label
    Friend WithEvents CmdRetry As Button
    Friend WithEvents CmdCancel As Button

    Public Sub New()
        LblMsg = New Label With {.Location = New Point(12, 12), .Size = New Size(376, 60)}
        CmdRetry = New Button With {.Text = "再試行", .Location = New Point(212, 80), .Size = New Size(85, 28)}
        CmdCancel = New Button With {.Text = "キャンセル", .DialogResult = DialogResult.Cancel, .Location = New Point(303, 80), .Size = New Size(85, 28)}
        Controls.AddRange({LblMsg, CmdRetry, CmdCancel})
        Text = "バックアップ"
        ClientSize = New Size(400, 120)
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        AcceptButton = CmdRetry
        CancelButton = CmdCancel
    End Sub

    Private Sub FrmRetry_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LblMsg.Text = "バックアップ先 " & BackupFolder & " が見つかりません。" & vbCrLf & "ドライブを接続して再試行してください。"
    End Sub

    Private Sub CmdRetry_Click(sender As Object, e As EventArgs) Handles CmdRetry.Click
        Try
            IO.Directory.CreateDirectory(BackupFolder)
        Catch ex As Exception
        End Try
        If Not NFol.FolderExt(BackupFolder) Then
            MessageBox.Show("バックアップ先が見つかりません")
            Exit Sub
        End If
        With New NIni(NFil.GetFullPath(CommonFolder, "HN.ini"))
            .SetIniString("DATA", "LNG_DATA", "0")
            .Close()
        End With
        DialogResult = DialogResult.OK
    End Sub
End Class
