' Stand-in for VideoConverterRun.exe (not in the repo), the converter that part 040 starts from its
' own folder: "/s <source .avi> /t <target .mp4> /b <bits per second>". It hands the conversion to
' Debian's ffmpeg (H.264 video at that bit rate, AAC sound) and, once ffmpeg has made the target,
' sets HKCU Software\Cyvinex\DE\Temp ONE_VIDEO_CONVERT_FLG to 1, which 040 reads as success.
' Exit code: ffmpeg's, 1 when an argument is missing.
Imports Microsoft.Win32

Module VideoConverterRun
    Function Main(args As String()) As Integer
        Dim Arg = Function(o As String) args.SkipWhile(Function(a) Not a.Equals(o, StringComparison.OrdinalIgnoreCase)).ElementAtOrDefault(1)
        If Arg("/s") Is Nothing OrElse Arg("/t") Is Nothing OrElse Arg("/b") Is Nothing Then Return 1
        Dim Ffmpeg As New ProcessStartInfo("ffmpeg", "-y -loglevel error -i """ & Arg("/s") & """ -c:v libx264 -b:v " & Arg("/b") &
                                           " -pix_fmt yuv420p -c:a aac """ & Arg("/t") & """") With {.UseShellExecute = False}
        Using p As Process = Process.Start(Ffmpeg)
            p.WaitForExit()
            If p.ExitCode = 0 AndAlso IO.File.Exists(Arg("/t")) Then
                Using k As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Cyvinex\DE\Temp")
                    k.SetValue("ONE_VIDEO_CONVERT_FLG", 1, RegistryValueKind.DWord)
                End Using
            End If
            Return p.ExitCode
        End Using
    End Function
End Module
