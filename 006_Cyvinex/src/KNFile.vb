Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' The files of a patient's karte note in its Clinical folder: each page's strokes KN&lt;No&gt;.isf
''' and record KN&lt;No&gt;.xml (a KNItem), their backups KN&lt;No&gt;_1 to _5, and KN.lock, which
''' marks the note as open on a computer.
''' </summary>
Public Class KNFile
    ''' <summary>
    ''' The pages in Folder, newest first: each KN&lt;No&gt;.xml that loads as a KNItem; the backups
    ''' are no pages.
    ''' </summary>
    Public Shared Function Pages(Folder As String) As List(Of KNItem)
        Dim KL As New List(Of KNItem)
        If Directory.Exists(Folder) Then
            For Each f As String In Directory.GetFiles(Folder, "KN*.xml")
                If Not Regex.IsMatch(Path.GetFileName(f), "^KN\d+\.xml$", RegexOptions.IgnoreCase) Then Continue For
                Dim kni As KNItem = GlobalRegistry.NXmlClass.LoadXmlClass(f, GetType(KNItem))
                If kni IsNot Nothing Then KL.Add(kni)
            Next
        End If
        Return KL.OrderByDescending(Function(c) c.Torokubi).ThenByDescending(Function(c) c.No).ToList
    End Function

    ''' <summary>
    ''' Before page file fname2 &amp; fext in BkFolder is saved again, its five generations move on:
    ''' _1 is the file as it stands, _5 the oldest.
    ''' </summary>
    Public Shared Sub Backup(BkFolder As String, fname2 As String, fext As String)
        '２）バックアップファイル生成処理(５世代)
        '  削除前のバックアップファイル生成

        For i As Integer = 5 To 1 Step -1
            Dim fn1 As String = Path.Combine(BkFolder, fname2 & "_" & CStr(i) & fext)
            Dim fn2 As String = Path.Combine(BkFolder, fname2 & "_" & CStr(i + 1) & fext)

            ' A failed delete or copy here is ignored and the save carries on.
            If File.Exists(fn1) Then
                Try
                    If i = 5 Then
                        File.Delete(fn1)
                    Else
                        File.Copy(fn1, fn2, True)
                    End If
                Catch ex As Exception

                End Try
            End If
        Next
        ''  保存前バックアップファイル
        If File.Exists(Path.Combine(BkFolder, fname2 & fext)) Then
            ' Generation 1 is the chart file as it stood before this save; it sits in the same
            ' Clinical folder as the live file.
            Dim fn As String = Path.Combine(BkFolder, fname2 & "_" & CStr(1) & fext)
            Try
                File.Copy(Path.Combine(BkFolder, fname2 & fext), fn, True)
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>Deletes page No in Folder with its backups.</summary>
    Public Shared Sub Delete(Folder As String, No As Integer)
        ' The main file and the _1 to _5 files, both .isf and .xml, are removed. Each file is
        ' checked first so that a missing one is skipped.
        If File.Exists(Path.Combine(Folder, "KN" & No & ".isf")) Then
            File.Delete(Path.Combine(Folder, "KN" & No & ".isf"))
        End If
        If File.Exists(Path.Combine(Folder, "KN" & No & ".xml")) Then
            File.Delete(Path.Combine(Folder, "KN" & No & ".xml"))
        End If
        If File.Exists(Path.Combine(Folder, "KN" & No & "_1.isf")) Then
            File.Delete(Path.Combine(Folder, "KN" & No & "_1.isf"))
        End If
        If File.Exists(Path.Combine(Folder, "KN" & No & "_1.xml")) Then
            File.Delete(Path.Combine(Folder, "KN" & No & "_1.xml"))
        End If
        If File.Exists(Path.Combine(Folder, "KN" & No & "_2.isf")) Then
            File.Delete(Path.Combine(Folder, "KN" & No & "_2.isf"))
        End If
        If File.Exists(Path.Combine(Folder, "KN" & No & "_2.xml")) Then
            File.Delete(Path.Combine(Folder, "KN" & No & "_2.xml"))
        End If
        If File.Exists(Path.Combine(Folder, "KN" & No & "_3.isf")) Then
            File.Delete(Path.Combine(Folder, "KN" & No & "_3.isf"))
        End If
        If File.Exists(Path.Combine(Folder, "KN" & No & "_3.xml")) Then
            File.Delete(Path.Combine(Folder, "KN" & No & "_3.xml"))
        End If
        If File.Exists(Path.Combine(Folder, "KN" & No & "_4.isf")) Then
            File.Delete(Path.Combine(Folder, "KN" & No & "_4.isf"))
        End If
        If File.Exists(Path.Combine(Folder, "KN" & No & "_4.xml")) Then
            File.Delete(Path.Combine(Folder, "KN" & No & "_4.xml"))
        End If
        If File.Exists(Path.Combine(Folder, "KN" & No & "_5.isf")) Then
            File.Delete(Path.Combine(Folder, "KN" & No & "_5.isf"))
        End If
        If File.Exists(Path.Combine(Folder, "KN" & No & "_5.xml")) Then
            File.Delete(Path.Combine(Folder, "KN" & No & "_5.xml"))
        End If
    End Sub

    ''' <summary>Marks the note in Folder as open on this computer.</summary>
    Public Shared Sub Lock(Folder As String)
        ' KN.lock is overwritten with this computer's name each time a patient is opened.
        Using sw As New StreamWriter(Path.Combine(Folder, "KN.lock"))
            sw.WriteLine(My.Computer.Name)
            sw.Flush()
            sw.Close()
        End Using
    End Sub
End Class
