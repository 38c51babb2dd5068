' Stand-in for AutoBackUp.exe (not in the repo), the program that part 004 registers as the daily
' task DCFAutoBackUp. While HKLM DE AutoBackupCheck is on, it mirrors the data folder into
' AutoBackupFolder with robocopy from the System folder, as 004's own backups do, and then writes
' LOG\LastBackup.txt; a failure is written to LOG\<PC>\AutoBackup.txt, which DE shows as the
' auto-backup error. Exit code: robocopy's.
Imports System.IO

Module AutoBackUp
    Function Main() As Integer
        Dim gr As New GlobalRegistry(False)
        If CInt(gr.regkey.GetValue("AutoBackupCheck", 0)) = 0 Then Return 0
        Dim From As String = gr.GetBaseFolder
        Dim Target As String = CStr(gr.regkey.GetValue("AutoBackupFolder", ""))
        Dim LogF As String = NFil.GetFullPath(From, "LOG\DCFBackupLog\" & Today.ToString("yyyyMMdd") & ".txt")
        Directory.CreateDirectory(Path.GetDirectoryName(LogF))
        Dim Robocopy As String = NFil.GetFullPath(Environment.GetFolderPath(Environment.SpecialFolder.System), "robocopy.exe")
        Dim p As Process = Process.Start(New ProcessStartInfo(Robocopy, """" & From & """ """ & Target & """ /MIR /FFT /R:0 /NFL /LOG:""" & LogF & """") With {.UseShellExecute = False})
        p.WaitForExit()
        If p.ExitCode <= 1 Then
            File.WriteAllText(NFil.GetFullPath(From, "LOG\LastBackup.txt"), Today.ToString("yyyy/MM/dd") & vbCrLf)
        Else
            Dim ErrF As String = NFil.GetFullPath(From, "LOG\" & My.Computer.Name & "\AutoBackup.txt")
            Directory.CreateDirectory(Path.GetDirectoryName(ErrF))
            File.WriteAllText(ErrF, "自動バックアップに失敗しました（" & Now.ToString("yyyy/MM/dd HH:mm") & "）。ログ：" & LogF & vbCrLf)
        End If
        Return p.ExitCode
    End Function
End Module
