' Provides folder helpers: normalizing a path to end in a backslash, testing writability with a
' probe file, and recursively copying a folder tree. CheckFolderWrite depends on
' CheckFolderPathString so the probe name is appended after a separator. FolderCopy calls itself
' for each subfolder and skips entries with the System attribute bit. Failures are recorded in a
' flag rather than stopping the copy.
Imports System.IO

Public Class NFol

    Public Shared Function CheckFolderWrite(ByVal CheckPath As String) As Boolean
        ' Errors from opening or closing are ignored, and the result depends only on whether the
        ' probe file exists afterwards.
        On Error Resume Next
        ' An empty input stays empty, so the probe becomes the relative name "TempCyvinex.txt".
        CheckPath = CheckFolderPathString(CheckPath)
        Dim FN As Integer = FreeFile()
        FileOpen(FN, CheckPath & "TempCyvinex.txt", OpenMode.Output)
        FileClose(FN)
        If NFil.FileExt(CheckPath & "TempCyvinex.txt") Then
            File.Delete(CheckPath & "TempCyvinex.txt")
            Return True
        Else
            Return False
        End If
    End Function

    Public Shared Function CheckFolderPathString(ByVal Str As String) As String
        ' An empty string is returned unchanged rather than becoming "\".
        If Str = "" Then Return ""
        If Right(Str, 1) <> "\" Then
            Return Str & "\"
        Else
            Return Str
        End If
    End Function

    Public Shared Function GetFolderName(ByVal FullPath As String) As String
        ' For example, "C:\a\b.txt" gives "C:\a\".
        Return CheckFolderPathString(Path.GetDirectoryName(FullPath))
    End Function

    Public Overloads Shared Function FolderExt(ByVal Str As String) As Boolean
        If Str = "" Then Return False
        Return Directory.Exists(Str)
    End Function

    Public Shared Function FolderCopy(ByVal Source As String, ByVal Target As String) As Boolean
        ' Set by any failed entry while the loops keep going, so one bad file does not stop the
        ' rest.
        Dim bError As Boolean
        Try
            Dim dinfo As New DirectoryInfo(Source)
            For Each drInfo As DirectoryInfo In dinfo.GetDirectories()
                Try
                    ' The binary attribute string has more than two digits only for values of 4 or
                    ' more. In that case, the first of its last three digits is the System bit
                    ' (value 4). For example, 16 gives "10000", whose digit is "0", so the folder
                    ' is copied. A value of 20 gives "10100", so the folder is skipped.
                    If Convert.ToString(drInfo.Attributes, 2).Length > 2 Then
                        If Mid(Right(Convert.ToString(drInfo.Attributes, 2), 3), 1, 1) = "0" Then
                            ' Each missing target subfolder is created before recursing into it.
                            ' The top-level Target itself must already exist.
                            If Not FolderExt(System.IO.Path.Combine(Target, drInfo.Name)) Then Directory.CreateDirectory(System.IO.Path.Combine(Target, drInfo.Name))
                            If Not FolderCopy(drInfo.FullName, System.IO.Path.Combine(Target, drInfo.Name)) Then bError = True
                        End If
                    Else
                        If Not FolderExt(System.IO.Path.Combine(Target, drInfo.Name)) Then Directory.CreateDirectory(System.IO.Path.Combine(Target, drInfo.Name))
                        If Not FolderCopy(drInfo.FullName, System.IO.Path.Combine(Target, drInfo.Name)) Then bError = True
                    End If
                Catch ex As Exception
                    bError = True
                End Try
            Next
            ' Files use the same System-bit filter and are copied with overwrite.
            For Each drInfo As FileInfo In dinfo.GetFiles()
                If Convert.ToString(drInfo.Attributes, 2).Length > 2 Then
                    If Mid(Right(Convert.ToString(drInfo.Attributes, 2), 3), 1, 1) = "0" Then
                        Try
                            File.Copy(drInfo.FullName, System.IO.Path.Combine(Target, drInfo.Name), True)
                        Catch ex As Exception
                            bError = True
                        End Try
                    End If
                Else
                    Try
                        File.Copy(drInfo.FullName, System.IO.Path.Combine(Target, drInfo.Name), True)
                    Catch ex As Exception
                        bError = True
                    End Try
                End If
            Next
        Catch ex As Exception
            ' A failure to list the source, for example when it does not exist, returns False at
            ' once.
            bError = True
            Return False
        End Try
        If bError Then
            Return False
        Else
            Return True
        End If
    End Function
End Class
