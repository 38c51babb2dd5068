Imports Leadtools
Imports Leadtools.Codecs
Public Class ReadLeadandSave
    Shared Function Fixinfo(ByVal Fn As String) As Boolean

        Try
            Dim c As New RasterCodecs
            Dim img As RasterImage = c.Load(Fn)
            If img IsNot Nothing Then
                c.Save(img, Fn, RasterImageFormat.Jpeg, 24)
            End If
            ' Also True when Load returns Nothing and nothing is saved.
            Return True
        Catch ex As Exception
            ' Any load or save exception yields False.
            Return False
        End Try
    End Function
End Class
