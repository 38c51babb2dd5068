' Static helpers for file and folder work. NFil wraps file checks, copy and delete that reset
' attributes, file-name cleanup and the Win32 short-path call. NFol makes folder paths end in a
' backslash, tests whether a folder can be written to, and copies a folder tree. Failures come
' back as False or an empty string rather than as exceptions, and a missing file counts as success
' for copy and delete. NFol builds on NFil.FileExt and on its own CheckFolderPathString, so
' callers can join a folder and a file name by plain concatenation.
Option Explicit On


Public Class NFil

    ''' <summary>
    ''' Win32 API that writes the 8.3 short form of an existing path into the buffer and returns its
    ''' length, or 0 on failure; Auto picks the Unicode or ANSI entry point.
    ''' </summary>
    Private Declare Auto Function GetShortPathName Lib "kernel32.dll" (
        ByVal lpszLongPath As String,
        ByVal lpszShortPath As System.Text.StringBuilder,
        ByVal cchBuffer As Integer) As Integer

    Public Shared Function GetFileName(ByVal FullPath As String) As String
        Return System.IO.Path.GetFileName(FullPath)
    End Function

    Public Shared Function GetSpecialFolder(ByVal Key As Environment.SpecialFolder) As String
        Return Environment.GetFolderPath(Key)
    End Function

    ''' <summary>
    ''' Empty input returns False without touching the disk; otherwise the result is True only for
    ''' an existing file, not for a folder.
    ''' </summary>
    Public Shared Function FileExt(ByVal Str As String) As Boolean
        If Str = "" Then Return False
        Return System.IO.File.Exists(Str)
    End Function

    Public Shared Function FileExt(ByVal Path As String, ByVal FileName As String) As Boolean
        ' If either part is empty the result is False before Path.Combine is reached.
        If Path = "" Or FileName = "" Then Return False
        Return System.IO.File.Exists(System.IO.Path.Combine(Path, FileName))
    End Function

    Public Shared Function GetFullPath(ByVal folder As String, ByVal file As String) As String
        Return My.Computer.FileSystem.CombinePath(folder, file)
    End Function

    ''' <summary>
    ''' Removes, rather than replaces, the nine characters Windows forbids in file names, so
    ''' "a:b?.txt" becomes "ab.txt"; a name made only of these characters comes back empty.
    ''' </summary>
    Public Shared Function GetSafetyFileName(ByVal FileName As String) As String
        GetSafetyFileName = FileName
        GetSafetyFileName = Replace(GetSafetyFileName, "\", "")
        GetSafetyFileName = Replace(GetSafetyFileName, "/", "")
        GetSafetyFileName = Replace(GetSafetyFileName, ":", "")
        GetSafetyFileName = Replace(GetSafetyFileName, "*", "")
        GetSafetyFileName = Replace(GetSafetyFileName, "?", "")
        GetSafetyFileName = Replace(GetSafetyFileName, """", "")
        GetSafetyFileName = Replace(GetSafetyFileName, "<", "")
        GetSafetyFileName = Replace(GetSafetyFileName, ">", "")
        GetSafetyFileName = Replace(GetSafetyFileName, "|", "")
    End Function

    Public Shared Function FileCopy(ByVal Source As String,
                                    ByVal Destination As String,
                                    Optional ByVal CheckDestFolder As Boolean = False) As Boolean

        ' With CheckDestFolder, the destination's parent folder is created first; a failure there
        ' returns False before any copy is tried.
        If CheckDestFolder Then
            If Not System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(Destination)) Then
                Try
                    System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(Destination))
                Catch ex As Exception
                    Return False
                End Try
            End If
        End If


        ' A missing source is treated as nothing to copy and reported as success.
        If Not FileExt(Source) Then Return True

        Try
            ' Overwrites an existing destination; resetting attributes afterward leaves the copy
            ' without read-only or hidden flags taken from the source.
            System.IO.File.Copy(Source, Destination, True)
            System.IO.File.SetAttributes(Destination, System.IO.FileAttributes.Normal)
            FileCopy = True
        Catch ex As Exception
            FileCopy = False
        End Try

    End Function

    Public Shared Function FileDelete(ByVal FileName As String) As Boolean
        ' An absent file already meets the goal, so the result is True.
        If Not FileExt(FileName) Then Return True
        Try
            ' Attributes are reset first because File.Delete throws on a read-only file.
            System.IO.File.SetAttributes(FileName, System.IO.FileAttributes.Normal)
            System.IO.File.Delete(FileName)
            FileDelete = True
        Catch ex As Exception
            FileDelete = False
        End Try
    End Function : '檔案刪除

    Public Shared Function FileDelete(ByVal Path As String, ByVal FileName As String) As Boolean
        ' Works like the single-path overload, with the folder and name joined by Path.Combine.
        If Not FileExt(Path, FileName) Then Return True
        Try
            System.IO.File.SetAttributes(System.IO.Path.Combine(Path, FileName), System.IO.FileAttributes.Normal)
            System.IO.File.Delete(System.IO.Path.Combine(Path, FileName))
            FileDelete = True
        Catch ex As Exception
            FileDelete = False
        End Try
    End Function

    Public Shared Function GetShortPath(ByVal path As String) As String
        Dim returnLength As Integer
        ' The buffer holds up to 1023 characters, and its capacity is passed to the API as the
        ' size limit.
        Dim shortPath As New System.Text.StringBuilder(1023)
        returnLength = GetShortPathName(path, shortPath, shortPath.Capacity)
        If returnLength = 0 Then Return "" '失敗回傳空字串
        Return shortPath.ToString
    End Function

End Class


Public Class NFol

    ''' <summary>
    ''' Tests write access by creating and then deleting a probe file in the folder. On Error Resume
    ''' Next swallows any failure to open or close it, so the result depends only on whether the
    ''' probe file exists afterward.
    ''' </summary>
    Public Shared Function CheckFolderWrite(ByVal CheckPath As String) As Boolean
        Dim FileNumber As Integer

        On Error Resume Next
        ' The trailing backslash added here lets the probe file name be appended by concatenation.
        CheckPath = CheckFolderPathString(CheckPath)

        FileNumber = FreeFile()
        FileOpen(FileNumber, CheckPath & "TempCyvinex.txt", OpenMode.Output)
        FileClose(FileNumber)

        If NFil.FileExt(CheckPath & "TempCyvinex.txt") Then
            System.IO.File.Delete(CheckPath & "TempCyvinex.txt")
            CheckFolderWrite = True
        Else
            CheckFolderWrite = False
        End If
    End Function

    ''' <summary>
    ''' Empty input stays empty; any other path gets one backslash only if it lacks one, so
    ''' "C:\Data" becomes "C:\Data\" and "C:\Data\" is unchanged.
    ''' </summary>
    Public Shared Function CheckFolderPathString(ByVal Str As String) As String
        If Str = "" Then Return ""

        If Right(Str, 1) <> "\" Then
            Return Str & "\"
        Else
            Return Str
        End If
    End Function : '有\符號的目錄輸出

    Public Shared Function GetFolderName(ByVal FullPath As String) As String
        ' Returns the containing folder with a trailing backslash, so "C:\a\b.txt" gives "C:\a\".
        Return CheckFolderPathString(System.IO.Path.GetDirectoryName(FullPath))
    End Function

    Public Shared Function FolderExt(ByVal Str As String) As Boolean
        If Str = "" Then Return False
        Return System.IO.Directory.Exists(Str)
    End Function

    ''' <summary>
    ''' Copies subfolders recursively first and then files into Target, and each recursive call
    ''' creates its target folder before descending. An error on a single entry sets CopyError and
    ''' the loop goes on, so everything else is still copied but the result is False.
    ''' </summary>
    Public Shared Function FolderCopy(ByVal Source As String, ByVal Target As String) As Boolean
        Dim CopyError As Boolean
        Try
            Dim dirInfo As New System.IO.DirectoryInfo(Source)
            Dim dir As System.IO.DirectoryInfo

            For Each dir In dirInfo.GetDirectories
                '兩種判斷方式
                Try
                    ' The attribute value as a binary string; its third digit from the right is
                    ' the bit worth 4, FileAttributes.System. Directory (16) gives "10000" with
                    ' digit "0", so it is copied; Directory plus System (20) gives "10100" with
                    ' digit "1", so it is skipped. Strings of two digits or fewer mean a value
                    ' below 4, which is always copied.
                    If Convert.ToString(dir.Attributes, 2).Length > 2 Then
                        If Mid(Right(Convert.ToString(dir.Attributes, 2), 3), 1, 1) = "0" Then
                            If Not FolderExt(System.IO.Path.Combine(Target, dir.Name)) Then
                                System.IO.Directory.CreateDirectory(System.IO.Path.Combine(Target, dir.Name))
                            End If
                            If Not FolderCopy(dir.FullName, System.IO.Path.Combine(Target, dir.Name)) Then
                                CopyError = True
                            End If
                        End If
                    Else
                        If Not FolderExt(System.IO.Path.Combine(Target, dir.Name)) Then
                            System.IO.Directory.CreateDirectory(System.IO.Path.Combine(Target, dir.Name))
                        End If
                        If Not FolderCopy(dir.FullName, System.IO.Path.Combine(Target, dir.Name)) Then
                            CopyError = True
                        End If
                    End If
                Catch ex As Exception
                    CopyError = True
                End Try
            Next dir

            For Each fiinfo As System.IO.FileInfo In dirInfo.GetFiles

                ' Files get the same System-attribute filter as folders, and existing files in
                ' Target are overwritten.
                If Convert.ToString(fiinfo.Attributes, 2).Length > 2 Then
                    If Mid(Right(Convert.ToString(fiinfo.Attributes, 2), 3), 1, 1) = "0" Then
                        Try
                            System.IO.File.Copy(fiinfo.FullName, System.IO.Path.Combine(Target, fiinfo.Name), True)
                        Catch ex As Exception
                            CopyError = True
                        End Try
                    End If
                Else
                    Try
                        System.IO.File.Copy(fiinfo.FullName, System.IO.Path.Combine(Target, fiinfo.Name), True)
                    Catch ex As Exception
                        CopyError = True
                    End Try
                End If

            Next fiinfo

        Catch ex As Exception
            ' If Source itself cannot be listed, for example because it does not exist, the copy
            ' ends at once.
            CopyError = True
            Return False
        End Try
        If CopyError Then Return False
        Return True
    End Function : '資料夾複製(含子資料夾)

End Class
