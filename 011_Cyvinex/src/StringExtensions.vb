Imports System.Runtime.CompilerServices

''' <summary>
''' NFil and NFol written on the path string itself: folder.GetFullPath(file), path.FileExt and
''' path.FolderExt.
''' </summary>
Public Module StringExtensions
    <Extension>
    Public Function GetFullPath(folder As String, file As String) As String
        Return NFil.GetFullPath(folder, file)
    End Function

    <Extension>
    Public Function FileExt(path As String) As Boolean
        Return NFil.FileExt(path)
    End Function

    <Extension>
    Public Function FolderExt(path As String) As Boolean
        Return NFol.FolderExt(path)
    End Function
End Module
