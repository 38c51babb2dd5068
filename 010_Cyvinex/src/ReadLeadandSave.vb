' Loads an image file with LEADTOOLS codecs and rewrites it in place as 24-bit JPEG, returning
' whether no exception occurred.
Imports Leadtools
Imports Leadtools.Codecs
Public Class ReadLeadandSave
    Shared Function Fixinfo(ByVal Fn As String) As Boolean

        Try
            Using c As New RasterCodecs
            Using img As RasterImage = c.Load(Fn)
            If img IsNot Nothing Then
                c.Save(img, Fn, RasterImageFormat.Jpeg, 24)
            End If
            End Using
            End Using
            Return True
        Catch ex As Exception
            ' Any load or save failure is reported as False rather than rethrown.
            Return False
        End Try
    End Function
End Class
