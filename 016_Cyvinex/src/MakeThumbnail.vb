' Creates JPEG thumbnails of image files at most 200 or 500 pixels tall and builds the matching
' target paths. Each GetThumImage variant decodes the source into an in-memory Bitmap, redraws it
' with bicubic interpolation, makes sure the target folder exists and saves it. Any exception
' along the way yields False. GetThumFileName and GetThumFileName500 put the target in a Thumbnail
' or Thumbnail500 subfolder beside the source.
Imports System.IO
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

Public Class MakeThumbnail

    ''' <summary>
    ''' Thumbnailを作成する
    ''' </summary>
    '''<param name="ImgFile">コピー元</param>
    '''<param name="TargetFile">コピー先</param>
    Public Shared Function GetThumImage(ByVal ImgFile As String, ByVal TargetFile As String) As Boolean
        Try
            Dim tbm As Bitmap
            Dim img As Image
            ' The decoded image is copied into a new Bitmap so it no longer depends on the stream,
            ' which GDI+ would otherwise need to keep open. The source file is released when this
            ' block ends.
            Using fs As New FileStream(ImgFile, FileMode.Open, FileAccess.Read)
                Using src As Image = Image.FromStream(fs)
                    img = New Bitmap(src)
                End Using
                fs.Close()
            End Using
            Dim gr As Graphics
            If img Is Nothing Then Return False
            ' Images under 200 pixels tall are not enlarged. They are redrawn at their own size,
            ' which still re-encodes them as JPEG.
            If img.Height < 200 Then
                tbm = New Bitmap(img.Width, img.Height)
                gr = Graphics.FromImage(tbm)
                gr.InterpolationMode = InterpolationMode.Bicubic
                gr.DrawImage(img, 0, 0, tbm.Width, tbm.Height)
                gr.Dispose()
            Else
                ' Width keeps the aspect ratio. A 600 wide, 400 tall image gives 200 / 400 * 600 =
                ' 300, so the thumbnail is 300 x 200. CInt rounds any fraction to the nearest
                ' integer.
                tbm = New Bitmap(CInt(200 / img.Height * img.Width), 200)
                gr = Graphics.FromImage(tbm)
                gr.InterpolationMode = InterpolationMode.Bicubic
                gr.DrawImage(img, 0, 0, tbm.Width, tbm.Height)
                gr.Dispose()
            End If
            img.Dispose()
            img = Nothing
            If Not tbm Is Nothing Then
                Dim Foldername As String = Path.GetDirectoryName(TargetFile)
                ' Folder creation errors are ignored here. If the folder is still missing, the
                ' save below throws and the method returns False.
                If Not NFol.FolderExt(Foldername) Then
                    Try
                        System.IO.Directory.CreateDirectory(Foldername)
                    Catch ex As Exception

                    End Try
                End If
                ' Always JPEG, whatever extension TargetFile has.
                ' Through a stream, so that a backslash path is mapped under Mono like other file calls.
                Using fs As New FileStream(TargetFile, FileMode.Create)
                    tbm.Save(fs, System.Drawing.Imaging.ImageFormat.Jpeg)
                End Using
                tbm.Dispose()
                tbm = Nothing
            End If

            Return True

        Catch dx As Exception
            ' Any failure, from an unreadable or non-image source to a failed save, is reported
            ' only as False, with no detail.
            Return False
        End Try

    End Function

    ''' <summary>
    ''' 500の大きさのサムネイルを作成する
    ''' </summary>
    '''<param name="ImgFile">コピー元</param>
    '''<param name="TargetFile">コピー先</param>
    Public Shared Function GetThumImage500(ByVal ImgFile As String, ByVal TargetFile As String) As Boolean
        Try
            Dim tbm As Bitmap
            Dim img As Image
            Using fs As New FileStream(ImgFile, FileMode.Open, FileAccess.Read)
                Using src As Image = Image.FromStream(fs)
                    img = New Bitmap(src)
                End Using
                fs.Close()
            End Using
            Dim gr As Graphics
            If img Is Nothing Then Return False
            If img.Height < 500 Then
                tbm = New Bitmap(img.Width, img.Height)
                gr = Graphics.FromImage(tbm)
                gr.InterpolationMode = InterpolationMode.Bicubic
                gr.DrawImage(img, 0, 0, tbm.Width, tbm.Height)
                gr.Dispose()
            Else
                ' Same scaling with 500. A 1000 wide, 1500 tall image gives 500 / 1500 * 1000 ≈
                ' 333.3, rounded to 333.
                tbm = New Bitmap(CInt(500 / img.Height * img.Width), 500)
                gr = Graphics.FromImage(tbm)
                gr.InterpolationMode = InterpolationMode.Bicubic
                gr.DrawImage(img, 0, 0, tbm.Width, tbm.Height)
                gr.Dispose()
            End If
            img.Dispose()
            img = Nothing
            If Not tbm Is Nothing Then
                Dim Foldername As String = Path.GetDirectoryName(TargetFile)
                If Not NFol.FolderExt(Foldername) Then
                    Try
                        System.IO.Directory.CreateDirectory(Foldername)
                    Catch ex As Exception

                    End Try
                End If
                Using fs As New FileStream(TargetFile, FileMode.Create)
                    tbm.Save(fs, System.Drawing.Imaging.ImageFormat.Jpeg)
                End Using
                tbm.Dispose()
                tbm = Nothing
            End If
            Return True
        Catch dx As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Keeps the file name but moves it into a Thumbnail subfolder, so img\a.png becomes
    ''' img\Thumbnail\a.png. The extension is kept even though GetThumImage writes JPEG data.
    ''' </summary>
    Public Shared Function GetThumFileName(ByVal fname As String) As String
        Dim Dnam As String = Path.GetDirectoryName(fname)
        Dim Fnam As String = Path.GetFileName(fname)
        Dim gp As String = Path.Combine(Dnam, "Thumbnail\" + Fnam)
        Return gp
    End Function

    ''' <summary>
    ''' Counterpart for the 500-pixel thumbnails, using a Thumbnail500 subfolder.
    ''' </summary>
    Public Shared Function GetThumFileName500(ByVal fname As String) As String
        Dim Dnam As String = Path.GetDirectoryName(fname)
        Dim Fnam As String = Path.GetFileName(fname)
        Dim gp As String = Path.Combine(Dnam, "Thumbnail500\" + Fnam)
        Return gp
    End Function
End Class
