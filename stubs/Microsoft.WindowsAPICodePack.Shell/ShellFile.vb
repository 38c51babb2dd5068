' Stand-in for the Windows API Code Pack's ShellFile (Microsoft.WindowsAPICodePack.Shell), which
' asks the Windows shell for a file's thumbnail. Linux has no shell thumbnails: the picture is the
' file's first frame, decoded by Debian's ffmpeg (videos and pictures), fitted into the size asked.

''' <summary>A file as the shell shows it.</summary>
Public Class ShellFile
    Public ReadOnly Property Path As String

    Private Sub New(Path As String)
        Me.Path = Path
    End Sub

    Public Shared Function FromFilePath(Path As String) As ShellFile
        If Not IO.File.Exists(Path) Then Throw New IO.FileNotFoundException("ファイルがありません", Path)
        Return New ShellFile(IO.Path.GetFullPath(Path))
    End Function

    Public ReadOnly Property Thumbnail As ShellThumbnail
        Get
            Return New ShellThumbnail(Me)
        End Get
    End Property
End Class

''' <summary>The thumbnails of one file.</summary>
Public Class ShellThumbnail
    Private ReadOnly File As ShellFile

    Friend Sub New(File As ShellFile)
        Me.File = File
    End Sub

    ''' <summary>The picture within 1024 by 1024 pixels, keeping its shape.</summary>
    Public ReadOnly Property ExtraLargeBitmap As System.Drawing.Bitmap
        Get
            Return Frame(1024)
        End Get
    End Property

    Private Function Frame(Size As Integer) As System.Drawing.Bitmap
        Dim Png As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".png")
        Dim Args As String = String.Format("-y -loglevel error -i ""{0}"" -frames:v 1 -vf scale={1}:{1}:force_original_aspect_ratio=decrease ""{2}""", File.Path, Size, Png)
        Using p As Process = Process.Start(New ProcessStartInfo("ffmpeg", Args) With {.UseShellExecute = False, .RedirectStandardError = True})
            Dim Err As String = p.StandardError.ReadToEnd
            p.WaitForExit()
            If p.ExitCode <> 0 OrElse Not IO.File.Exists(Png) Then Throw New InvalidOperationException("サムネイルを作成できません: " & Err)
        End Using
        Try
            Using b As New System.Drawing.Bitmap(Png)
                Return New System.Drawing.Bitmap(b)
            End Using
        Finally
            IO.File.Delete(Png)
        End Try
    End Function
End Class
