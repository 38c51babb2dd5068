' Decides whether a file should be loaded by its folder and name. The file's own folder name,
' compared in lowercase, is rejected against one list, and its parent folder's name against a
' second list. Inside a "cp" folder, some files are rejected when no XML file with the same base
' name sits beside them. Any file not rejected returns True.
Imports System.IO

Public Class CheckLoadFile
    'ロード、遅延型からアクセスするファイルのチェックを行う関数
    Public Shared Function CheckLoadFileName(ByVal f As FileInfo) As Boolean
        'ロードしないフォルダチェック
        Dim LoadEach As New List(Of String)
        ' Entries must be lowercase, because each is compared with the folder name after StrConv
        ' lowercases it.
        LoadEach.Add("thumbnail")
        LoadEach.Add("thumbnail500")
        LoadEach.Add("expansion")
        LoadEach.Add("att")
        LoadEach.Add("cv")
        LoadEach.Add("draw")
        LoadEach.Add("hreader")
        LoadEach.Add("master")
        LoadEach.Add("trashbox")
        LoadEach.Add("trash")
        LoadEach.Add("pdc")
        LoadEach.Add("mmc")
        LoadEach.Add("www")
        LoadEach.Add("audio")
        LoadEach.Add("shishiki")

        For Each s As String In LoadEach
            If StrConv(f.Directory.Name, VbStrConv.Lowercase) = s Then Return False
        Next
        ' This second list is tested against the parent of the file's folder rather than the
        ' folder itself.
        LoadEach = New List(Of String)
        LoadEach.Add("trashbox")
        LoadEach.Add("cv")
        LoadEach.Add("doc")
        ' A folder whose name equals its root's name is the root itself, so Parent is only read
        ' when a parent exists.
        If f.Directory.Name <> f.Directory.Root.Name Then
            For Each s As String In LoadEach
                If StrConv(f.Directory.Parent.Name, VbStrConv.Lowercase) = s Then Return False
            Next
        End If

        'カルテ・帳票のXMLがない場合追加しない
        If StrConv(f.Directory.Name, VbStrConv.Lowercase) = "cp" Then
            ' A name containing an underscore always needs the XML, so "A_1.pdf" needs "A_1.xml"
            ' in the same folder.
            If f.Name.IndexOf("_") > -1 AndAlso _
                Not File.Exists(Path.Combine(f.Directory.FullName, Path.GetFileNameWithoutExtension(f.Name) & ".xml")) Then Return False
            ' Names without an underscore need the XML only if they start with PLAQUE or POCKET,
            ' matched case-sensitively; any other name passes.
            If f.Name.StartsWith("PLAQUE", StringComparison.Ordinal) AndAlso _
                f.Name.IndexOf("_") = -1 AndAlso _
                Not File.Exists(Path.Combine(f.Directory.FullName, Path.GetFileNameWithoutExtension(f.Name) & ".xml")) Then Return False
            If f.Name.StartsWith("POCKET", StringComparison.Ordinal) AndAlso _
                f.Name.IndexOf("_") = -1 AndAlso _
                Not File.Exists(Path.Combine(f.Directory.FullName, Path.GetFileNameWithoutExtension(f.Name) & ".xml")) Then Return False
        End If
        Return True
    End Function
End Class
