Imports System.Web.Http
Imports Cyvinex.ModelClass

Namespace Controllers
Public Class VideoFileController
    Inherits ApiController
    ''' <summary>
    ''' The token is the current local time to the second, so two calls within one second receive
    ''' the same token and would write to the same chunk files.
    ''' </summary>
    Function GetFileToken() As String
        Return Now.ToString("yyyyMMddHHmmss")
    End Function
    ''' <summary>
    ''' Stores one base64 chunk as Video\Token.NNN in the patient folder. When Finish is set, it
    ''' joins the chunk files in order into Token.mp4 and writes video metadata beside it. Returns
    ''' False for a rejected token or any exception, and True otherwise.
    ''' </summary>
    Public Function SetFile(ByVal Token As String, No As Integer, ByVal KaruteNo As String, Finish As Boolean, ByVal Base64 As String, Satsueibi As Date) As Boolean
        ' A token containing a character invalid in file names is rejected before any folder or
        ' file is touched. A null or empty token passes this check.
        If Not IsFileNamePart(Token) Then Return False
        Dim g As New GlobalRegistry(, True, True)
        Dim BS As BaseSettingInfo = g.BS
        ' Example: Token "T" and No 7 give Video\T.007. No 1000 gives T.1000, which the merge loop
        ' never reads.
        Dim f As String = IO.Path.Combine(g.GetPatientFolder(KaruteNo), "Video\" & Token & "." & No.ToString("D3"))
        Try
            If Not IO.Directory.Exists(IO.Path.GetDirectoryName(f)) Then
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(f))
            End If
            Dim buffer As Byte() = Convert.FromBase64String(Base64)
            Using fs As New System.IO.FileStream(f, IO.FileMode.Create, IO.FileAccess.Write)
                fs.Write(buffer, 0, buffer.Length)
                fs.Close()
            End Using
            If Finish Then
                Dim F2 As String = IO.Path.Combine(g.GetPatientFolder(KaruteNo), "Video\" & Token & ".mp4")
                Using bw As New IO.BinaryWriter(New IO.FileStream(F2, IO.FileMode.Create))
                    ' Merging starts at chunk 001 and stops at the first missing number, so chunks
                    ' after a gap are left out. At most 999 chunks are joined, and the chunk files
                    ' are left in place afterwards.
                    For i = 1 To 999
                        Dim f_pos As String = IO.Path.Combine(g.GetPatientFolder(KaruteNo), "Video\" & Token & "." & i.ToString("D3"))
                        If Not IO.File.Exists(f_pos) Then Exit For
                        bw.Write(IO.File.ReadAllBytes(f_pos))
                    Next
                    bw.Close()
                End Using
                Dim videoImageInfo As New ImageInfomation
                With videoImageInfo
                    .ImageDate = Satsueibi
                    .ExeID = ExeIDEnum.VideoMP4
                    .ImageType = ImageTypeEnum.Video
                    .KNo = KaruteNo
                End With
                ' The result of this save is not checked, so the call still returns True if only
                ' the metadata write fails.
                GlobalRegistry.NXmlClass.SaveXmlClass(IO.Path.Combine(g.GetPatientFolder(KaruteNo), "Video\" & Token & ".xml"), videoImageInfo, GetType(ImageInfomation))

            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Accepts null or empty. Otherwise it requires that no character from GetInvalidFileNameChars
    ''' appears, which also rules out path separators.
    ''' </summary>
    Private Shared Function IsFileNamePart(ByVal value As String) As Boolean
        If String.IsNullOrEmpty(value) Then Return True
        Return value.IndexOfAny(IO.Path.GetInvalidFileNameChars()) < 0
    End Function

End Class
End Namespace
