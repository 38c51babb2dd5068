''' <summary>
''' Master\StdMovie.xml, the list of standard videos (paths under the data folder) that the
''' compare window offers beside the patient's own.
''' </summary>
Public Module StdMovieList
    ''' <summary>The standard videos whose file is there; the list file is rewritten without the others.</summary>
    Public Function Load(gr As GlobalRegistry) As List(Of StdMovie)
        Dim VL As List(Of StdMovie) = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder, "Master\StdMovie.xml"),
                                                   GetType(List(Of StdMovie)))
        ' A missing or unreadable list file gives an empty standard list.
        If VL Is Nothing Then
            VL = New List(Of StdMovie)
        End If
        'まず存在しない情報は先に削除
        Dim Lst3 As New List(Of StdMovie)
        For Each CurMov As StdMovie In VL
            If Not NFil.FileExt(NFil.GetFullPath(gr.GetBaseFolder, CurMov.Video)) Then    'ないので削除リストに入れる
                Lst3.Add(CurMov)
            End If
        Next
        If Lst3.Count > 0 Then
            For Each CurMov2 As StdMovie In Lst3
                VL.Remove(CurMov2)
            Next
            Save(gr, VL)
        End If
        Return VL
    End Function

    Public Sub Save(gr As GlobalRegistry, VL As List(Of StdMovie))
        GlobalRegistry.NXmlClass.SaveXmlClass(NFil.GetFullPath(gr.GetBaseFolder, "Master\StdMovie.xml"),
                                              VL, GetType(List(Of StdMovie)), False, Nothing)
    End Sub
End Module
