' Provides static file helpers: existence checks that treat an empty string as absent, and copy
' and delete that report success as a Boolean instead of throwing. It also strips characters that
' cannot appear in file names and converts a path to its short form through kernel32. Copy and
' delete check existence through FileExt first, so a missing source or target counts as success.
Imports System.IO
Imports System.Text

Public Class NFil
    ''' <summary>
    ''' Auto lets the runtime choose the ANSI or Unicode entry point; a return of 0 means the call
    ''' failed.
    ''' </summary>
    Private Declare Auto Function GetShortPathName Lib "kernel32.dll" (ByVal lpszLongPath As String, _
     ByVal lpszShortPath As StringBuilder, ByVal cchBuffer As Integer) As Integer

    Public Shared Function GetFileName(ByVal FullPath As String) As String
        Return Path.GetFileName(FullPath)
    End Function

    Public Shared Function GetSpecialFolder(ByVal Key As Environment.SpecialFolder) As String
        Return Environment.GetFolderPath(Key)
    End Function

    Public Overloads Shared Function FileExt(ByVal Str As String) As Boolean
        ' An empty path returns False without touching the file system.
        If Str = "" Then Return False
        Return File.Exists(Str)
    End Function

    Public Overloads Shared Function FileExt(ByVal Path As String, ByVal FileName As String) As Boolean
        ' Or evaluates both operands; if either part is empty, the result is False.
        If Path = "" Or FileName = "" Then Return False
        Return File.Exists(System.IO.Path.Combine(Path, FileName))
    End Function

    Public Shared Function GetFullPath(ByVal folder As String, ByVal file As String) As String
        Return System.IO.Path.Combine(folder, file)
    End Function

    Public Shared Function GetSafetyFileName(ByVal FileName As String) As String
        ' Removes the nine characters \ / : * ? " < > |, so "a/b:c.txt" becomes "abc.txt".
        Return Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(FileName, "\", ""), "/", ""), ":", ""), "*", ""), "?", ""), Chr(34), ""), "<", ""), ">", ""), "|", "")
    End Function

    Public Shared Function FileCopy(ByVal Source As String, ByVal Destination As String, Optional ByVal CheckDestFolder As Boolean = False) As Boolean
        ' The destination folder is created only when requested, and a failed creation returns
        ' False before any copy.
        If CheckDestFolder AndAlso Not Directory.Exists(IO.Path.GetDirectoryName(Destination)) Then
            Try
                Directory.CreateDirectory(IO.Path.GetDirectoryName(Destination))
            Catch ex As Exception
                Return False
            End Try
        End If

        ' A missing source returns True because there is nothing to copy.
        If Not FileExt(Source) Then Return True
        Try
            File.Copy(Source, Destination, True)
            ' Normal attributes are set on the copy so it does not stay read-only.
            File.SetAttributes(Destination, FileAttributes.Normal)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Overloads Shared Function FileDelete(ByVal FileName As String) As Boolean
        ' A file that is already absent counts as deleted.
        If Not FileExt(FileName) Then Return True
        Try
            ' Attributes are reset first so a read-only file can still be deleted.
            File.SetAttributes(FileName, FileAttributes.Normal)
            File.Delete(FileName)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Overloads Shared Function FileDelete(ByVal Path As String, ByVal FileName As String) As Boolean
        If Not FileExt(Path, FileName) Then Return True
        Try
            File.SetAttributes(System.IO.Path.Combine(Path, FileName), FileAttributes.Normal)
            File.Delete(System.IO.Path.Combine(Path, FileName))
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Function GetShortPath(ByVal path As String) As String

        ' The buffer's capacity is passed as the size limit, and a result of 0 returns an empty
        ' string.
        Dim buffer As New StringBuilder(1023)
        If GetShortPathName(path, buffer, buffer.Capacity) = 0 Then
            Return ""
        End If

        Return buffer.ToString()

    End Function

End Class
