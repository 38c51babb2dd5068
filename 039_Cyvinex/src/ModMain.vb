Imports System.IO

''' <summary>
''' Unregisters a fixed set of COM libraries from the Windows system folder by running regsvr32 on
''' each one in turn. Both the tool and every library path come from that one folder, and a failure
''' on one library is reported without stopping the rest.
''' </summary>
Module ModMain

    Sub Main()
        Dim regsvr32 As String

        ' FileList
        Dim fileList As New List(Of String)
        ' Libraries are unregistered in the order they are added here, and a name listed twice is
        ' simply processed twice.
        fileList.Add("DSKernel2.dll")
        fileList.Add("LDECSCR2.dll")
        fileList.Add("LDecVorbis.dll")
        fileList.Add("LENCSCR2.dll")
        fileList.Add("LEncVorbis.dll")
        fileList.Add("LMACalBk.dll")
        fileList.Add("LMAChrs.dll")
        fileList.Add("LMAConv.dll")
        fileList.Add("LMAEcho.dll")
        fileList.Add("LMAFlng.dll")
        fileList.Add("LMAMpgCnv.dll")
        fileList.Add("LMAPhase.dll")
        fileList.Add("LMAVol.dll")
        fileList.Add("LMAVUMeter.dll")
        fileList.Add("LMOggMux.dll")
        fileList.Add("LMOggSpl.dll")
        fileList.Add("LMVAdd.dll")
        fileList.Add("LMVAutoCont.dll")
        fileList.Add("LMVAutoInt.dll")
        fileList.Add("LMVAutoLvl.dll")
        fileList.Add("LMVClr.dll")
        fileList.Add("LMVClrRp.dll")
        fileList.Add("LMVDblck.dll")
        fileList.Add("LMVEdgEnh.dll")
        fileList.Add("LMVEmbs.dll")
        fileList.Add("LMVGamma.dll")
        fileList.Add("LMVMiscFX.dll")
        fileList.Add("LMVMosc.dll")
        fileList.Add("LMVMtnFX.dll")
        fileList.Add("LMVRGBxf.dll")
        fileList.Add("LMVYUVxf.dll")
        fileList.Add("LMWMReader.dll")
        fileList.Add("ltmm175.dll")
        fileList.Add("LCODCJ2K2.dll")
        fileList.Add("LCodcCMP2.dll")

        Dim system As String = Environment.GetFolderPath(Environment.SpecialFolder.System)
        ' Because regsvr32 is taken from this same folder, the tool and the libraries it acts on
        ' always come from one location.
        regsvr32 = Path.Combine(system, "regsvr32.exe")

        For Each file As String In fileList
            ' Each regsvr32 is waited for, one after another, and a library that it could not
            ' unregister is reported. /u unregisters and /s hides its dialogs.
            Using p As Process = Process.Start(New ProcessStartInfo(regsvr32, "/u /s """ & Path.Combine(system, file) & """") With {.UseShellExecute = False})
                p.WaitForExit()
                ' A nonzero exit code only prints a console line, so the loop moves on to the next
                ' library and Main still ends normally.
                If p.ExitCode <> 0 Then
                    Console.WriteLine(file & " の登録を解除できませんでした (regsvr32 " & p.ExitCode & ")")
                End If
            End Using
        Next
    End Sub
End Module
