' Validates the install and data folders, builds an export request from the command line, and runs
' ClsPP.ExportPP. The install directory comes from the HKLM Cyvinex Plus3 key, or from the Plus5
' key when Plus3 is missing. Settings are read from PTrans.ini in that directory. ErrorCode is set
' before each step that can fail, so the Catch block reports which stage failed. On success,
' GLOBAL/ERROR is set to 999 in the ini; on failure, it holds that code.
Option Explicit On
Option Strict On

Module ModMain

    <STAThread()>
    Public Sub Main(ByVal CmdArgs() As String)
        Dim reg As New GlobalRegistry(False, True, False, False)
        Dim ErrorCode As Integer = 0
        Dim ini As NIni = Nothing

        Try
            Dim regkey As Microsoft.Win32.RegistryKey
            regkey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Cyvinex\Plus3")
            If (regkey Is Nothing) Then
                regkey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Cyvinex\Plus5")
                If (regkey Is Nothing) Then
                    ErrorCode = 102
                    Throw New Exception  '初期設定ビルダーが起動していない
                End If
            End If

            Dim ipath As String = CType(regkey.GetValue("InstallDir", ""), String)
            If ipath = "" Then
                ErrorCode = 102
                Throw New Exception  '初期設定ビルダーが起動していない
            End If
            If (IO.Directory.Exists(ipath) = False) Then
                ErrorCode = 102
                Throw New Exception '初期設定ビルダーが起動していない
            End If

            ' Code 101 covers both an empty base folder from GlobalRegistry and a base folder that
            ' does not exist on disk.
            If reg.GetBaseFolder() = "" Then
                ErrorCode = 101
                Throw New Exception 'データフォルダ設定されていない
            End If
            If (IO.Directory.Exists(reg.GetBaseFolder()) = False) Then
                ErrorCode = 101
                Throw New Exception 'データフォルダ作成されていない
            End If

            ' This is set before NIni is created, so a failure while opening the ini reports 103.
            ' In that case ini stays Nothing and the code reaches only the console.
            ErrorCode = 103
            ini = New NIni(IO.Path.Combine(ipath, "PTrans.ini"))

            Dim clsPP As New ClsPP(reg, ini)
            Dim di As New ClsPP.DI()

            ' Only 4 or 2 arguments fill di; any other count reaches ExportPP with di's fields
            ' unset. An 8-character date in yyyyMMdd form is rebuilt as yyyy/MM/dd before CDate. A
            ' bad date or number throws with code 103.
            If CmdArgs.Length = 4 Then
                'カルテ番号
                di.KaruteNo = Trim(CmdArgs(0))

                If CmdArgs(1).Length = 8 Then
                    '診療日
                    di.Shinryobi = CDate(Mid(CmdArgs(1), 1, 4) & "/" & Mid(CmdArgs(1), 5, 2) & "/" & Mid(CmdArgs(1), 7, 2))
                Else
                    '診療日
                    di.Shinryobi = CDate(CmdArgs(1))
                End If

                '初診(1, 2, 3, .....)
                di.Plaque = CInt(CmdArgs(2))

                '再診(0, 1, 2, ... )
                di.Pocket = CInt(CmdArgs(3))
            ElseIf CmdArgs.Length = 2 Then
                'カルテ番号
                di.KaruteNo = Trim(CmdArgs(0))
                If CmdArgs(1).Length = 8 Then
                    '診療日
                    di.Shinryobi = CDate(Mid(CmdArgs(1), 1, 4) & "/" & Mid(CmdArgs(1), 5, 2) & "/" & Mid(CmdArgs(1), 7, 2))
                Else
                    '診療日
                    di.Shinryobi = CDate(CmdArgs(1))
                End If
                '初診(1, 2, 3, .....)
                di.Plaque = 1

                '再診(0, 1, 2, ... )
                di.Pocket = 1
            End If

            ' A positive return from ExportPP is kept as the code the Catch block writes.
            ErrorCode = clsPP.ExportPP(di)
            If ErrorCode > 0 Then
                Throw New Exception
            End If

            ' A failed final write is an ini failure (103), not the normal end.
            ErrorCode = 103
            If ini.SetIniString("GLOBAL", "ERROR", "999") = False Then   '終了コード
                Throw New Exception
            End If
            ErrorCode = 118 '正常終了
            ini.Close()
        Catch myException As Exception
            ' Main returns normally after a failure, so the process exit status does not carry
            ' ErrorCode.
            System.Console.WriteLine(ErrorCode)
            If ini IsNot Nothing Then
                ini.SetIniString("GLOBAL", "ERROR", CStr(ErrorCode))
                ini.SetIniString("GLOBAL", "ERROR1", myException.Message.ToString)
            End If
            Return
        End Try
    End Sub

End Module
