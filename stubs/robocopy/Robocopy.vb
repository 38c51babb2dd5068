' Stand-in for Windows robocopy.exe, as part 004 (and the AutoBackUp stand-in) start it:
'   robocopy "source" "target" /MIR /FFT /TEE /E /FP /NS /NP /TS /R:0 /NFL /LOG:"file"
' It copies the source folder into the target for real: new and changed files (size or time; /FFT
' allows two seconds), subfolders with /E or /MIR, and with /MIR or /PURGE it deletes what the
' target holds and the source lacks. The log goes to /LOG (and with /TEE to the console too). The
' exit code is robocopy's bit mask: 1 files copied, 2 extra files or folders found, 8 some copies
' failed, 16 nothing done (no source, or the log cannot be written). Other options only shape
' robocopy's log and are accepted as given.
Imports System.IO

Module Robocopy
    Private ReadOnly Log As New List(Of String)
    Private Subdirs, Purge, NoFileList As Boolean
    Private Tolerance As TimeSpan
    Private Copied, Skipped, Failed, Extras, DirsMade As Integer

    Function Main(args As String()) As Integer
        Dim Options = args.Skip(2).ToList
        Dim Has = Function(o As String) Options.Any(Function(a) a.Equals(o, StringComparison.OrdinalIgnoreCase))
        Dim LogFile = Options.Where(Function(a) a.StartsWith("/LOG:", StringComparison.OrdinalIgnoreCase)).Select(Function(a) a.Substring(5)).FirstOrDefault
        Purge = Has("/MIR") OrElse Has("/PURGE")
        Subdirs = Has("/MIR") OrElse Has("/E") OrElse Has("/S")
        NoFileList = Has("/NFL")
        Tolerance = If(Has("/FFT"), TimeSpan.FromSeconds(2), TimeSpan.Zero)
        Dim Rule As New String("-"c, 79)
        Log.AddRange({Rule, "   ROBOCOPY (stand-in)", Rule, "  Started : " & Now.ToString("yyyy/MM/dd HH:mm:ss"),
                      "   Source : " & args.ElementAtOrDefault(0), "     Dest : " & args.ElementAtOrDefault(1),
                      "  Options : " & String.Join(" ", Options), Rule})
        Dim Code As Integer
        If args.Length < 2 OrElse Not Directory.Exists(args(0)) Then
            Log.Add("ERROR : the source folder does not exist.")
            Code = 16
        Else
            Copy(args(0), args(1))
            Code = If(Copied > 0, 1, 0) Or If(Extras > 0, 2, 0) Or If(Failed > 0, 8, 0)
        End If
        Log.AddRange({Rule, String.Format("    Dirs : {0,9} made", DirsMade),
                      String.Format("   Files : {0,9} copied {1,9} skipped {2,9} failed {3,9} extras", Copied, Skipped, Failed, Extras),
                      "   Ended : " & Now.ToString("yyyy/MM/dd HH:mm:ss")})
        If LogFile IsNot Nothing Then
            Try
                File.WriteAllLines(LogFile, Log)
            Catch ex As Exception
                Console.WriteLine("ERROR : the log file cannot be written: " & ex.Message)
                Return 16
            End Try
        End If
        If LogFile Is Nothing OrElse Has("/TEE") Then Log.ForEach(AddressOf Console.WriteLine)
        Return Code
    End Function

    Private Sub Copy(Source As String, Target As String)
        Try
            If Not Directory.Exists(Target) Then
                Directory.CreateDirectory(Target)
                DirsMade += 1
                Log.Add(vbTab & "New Dir" & vbTab & Target)
            End If
            For Each F In Directory.GetFiles(Source)
                Dim T = Path.Combine(Target, Path.GetFileName(F))
                Try
                    If File.Exists(T) AndAlso New FileInfo(T).Length = New FileInfo(F).Length AndAlso
                       (File.GetLastWriteTimeUtc(T) - File.GetLastWriteTimeUtc(F)).Duration <= Tolerance Then
                        Skipped += 1
                        Continue For
                    End If
                    File.Copy(F, T, True)
                    File.SetLastWriteTimeUtc(T, File.GetLastWriteTimeUtc(F))
                    Copied += 1
                    If Not NoFileList Then Log.Add(vbTab & "New File" & vbTab & F)
                Catch ex As Exception
                    Failed += 1
                    Log.Add("ERROR : copying " & F & " : " & ex.Message)
                End Try
            Next
            If Purge Then
                For Each T In Directory.GetFiles(Target).Where(Function(x) Not File.Exists(Path.Combine(Source, Path.GetFileName(x))))
                    File.Delete(T)
                    Extras += 1
                    If Not NoFileList Then Log.Add(vbTab & "*EXTRA File" & vbTab & T)
                Next
                For Each T In Directory.GetDirectories(Target).Where(Function(x) Not Directory.Exists(Path.Combine(Source, Path.GetFileName(x))))
                    Directory.Delete(T, True)
                    Extras += 1
                    Log.Add(vbTab & "*EXTRA Dir" & vbTab & T)
                Next
            End If
            If Subdirs Then
                For Each D In Directory.GetDirectories(Source)
                    Copy(D, Path.Combine(Target, Path.GetFileName(D)))
                Next
            End If
        Catch ex As Exception
            Failed += 1
            Log.Add("ERROR : " & Target & " : " & ex.Message)
        End Try
    End Sub
End Module
