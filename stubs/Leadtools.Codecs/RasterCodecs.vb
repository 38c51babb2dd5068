' Stand-in for the LEADTOOLS codecs assembly (Leadtools.Codecs), which no package registry serves.
' Image files are read and written through System.Drawing (libgdiplus under Mono), and their
' EXIF/TIFF tags and JPEG comment are read. Only the members that the callers call.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO

Public Class RasterCodecs
    Implements IDisposable

    Private Shared ReadOnly Formats As New Dictionary(Of RasterImageFormat, ImageFormat) From {
        {RasterImageFormat.Jpeg, ImageFormat.Jpeg}, {RasterImageFormat.ExifJpeg411, ImageFormat.Jpeg},
        {RasterImageFormat.ExifJpeg422, ImageFormat.Jpeg}, {RasterImageFormat.Png, ImageFormat.Png},
        {RasterImageFormat.Bmp, ImageFormat.Bmp}, {RasterImageFormat.Tif, ImageFormat.Tiff},
        {RasterImageFormat.Gif, ImageFormat.Gif}}

    ''' <summary>
    ''' The EXIF/TIFF tag numbers of the comments ReadComments returns.
    ''' </summary>
    Private Shared ReadOnly CommentTags As New Dictionary(Of Integer, RasterCommentMetadataType) From {
        {&H10E, RasterCommentMetadataType.ImageDescription}, {&H110, RasterCommentMetadataType.Model},
        {&H131, RasterCommentMetadataType.Software}, {&H13B, RasterCommentMetadataType.Artist},
        {&H13C, RasterCommentMetadataType.HostComputer}, {&H9003, RasterCommentMetadataType.DateTimeOriginal}}

    Public ReadOnly Property Options As New CodecsOptions

    ''' <summary>
    ''' Loads the first page of a JPEG, PNG, BMP, TIFF or GIF file. The file is read whole first, so
    ''' it is not held open and can be saved over. A TIFF is turned by its orientation tag unless
    ''' Options.Tiff.Load.IgnoreViewPerspective is set.
    ''' </summary>
    Public Function Load(fileName As String) As RasterImage
        Using img = Image.FromStream(New MemoryStream(File.ReadAllBytes(fileName)))
            Dim ri = RasterImage.FromImage(img)
            If Not Options.Tiff.Load.IgnoreViewPerspective AndAlso img.RawFormat.Guid = ImageFormat.Tiff.Guid AndAlso img.PropertyIdList.Contains(&H112) Then
                ' Orientation 1-8: upright, mirrored, half turn, flipped, transposed, quarter turn,
                ' transversed, three quarter turns.
                Dim o = BitConverter.ToUInt16(img.GetPropertyItem(&H112).Value, 0) Mod 9
                ri.Turn({0, 0, 0, 2, 2, 1, 1, 3, 3}(o), {2, 4, 5, 7}.Contains(o))
            End If
            Return ri
        End Using
    End Function

    ''' <summary>
    ''' Writes image in format, at 24 bits per pixel when bitsPerPixel is 24 and at 32 otherwise.
    ''' JPEG is written at the encoder's default quality.
    ''' </summary>
    Public Sub Save(image As RasterImage, fileName As String, format As RasterImageFormat, bitsPerPixel As Integer)
        Using bmp As New Bitmap(image.Width, image.Height, If(bitsPerPixel = 24, PixelFormat.Format24bppRgb, PixelFormat.Format32bppArgb)),
              g = Graphics.FromImage(bmp), fs = File.Create(fileName)
            g.DrawImage(image.Bitmap, New Rectangle(0, 0, image.Width, image.Height))
            bmp.Save(fs, Formats(format))
        End Using
    End Sub

    Public Function GetInformation(fileName As String, totalPages As Boolean) As CodecsImageInfo
        Using img = Image.FromStream(New MemoryStream(File.ReadAllBytes(fileName)))
            Return New CodecsImageInfo(Formats.First(Function(f) f.Value.Guid = img.RawFormat.Guid).Key)
        End Using
    End Function

    ''' <summary>
    ''' The file's JPEG comment segment as Description, then its EXIF/TIFF text tags named in
    ''' RasterCommentMetadataType.
    ''' </summary>
    Public Function ReadComments(fileName As String, pageNumber As Integer) As RasterCommentMetadataCollection
        Dim comments As New RasterCommentMetadataCollection
        Dim b = File.ReadAllBytes(fileName)
        For Each i In JpegSegments(b).Where(Function(s) b(s + 1) = &HFE).Take(1)
            comments.Add(New RasterCommentMetadata(RasterCommentMetadataType.Description, New ArraySegment(Of Byte)(b, i + 4, b(i + 2) * 256 + b(i + 3) - 2).ToArray()))
        Next
        For Each t In ReadTiffTags(b).Where(Function(tag) CommentTags.ContainsKey(tag.Id))
            comments.Add(New RasterCommentMetadata(CommentTags(t.Id), t.GetData()))
        Next
        Return comments
    End Function

    ''' <summary>
    ''' The tags of the file's first image directory and of its EXIF directory.
    ''' </summary>
    Public Function ReadTags(fileName As String, pageNumber As Integer) As RasterCollection(Of RasterTagMetadata)
        Return ReadTiffTags(File.ReadAllBytes(fileName))
    End Function

    ''' <summary>
    ''' Where the segments of a JPEG file start (FF xx, each after the first with a two-byte
    ''' length), up to the image data (FF DA); none for other files.
    ''' </summary>
    Private Shared Iterator Function JpegSegments(b As Byte()) As IEnumerable(Of Integer)
        If b.Length < 4 OrElse b(0) <> &HFF OrElse b(1) <> &HD8 Then Return
        Dim i = 2
        While i + 4 <= b.Length AndAlso b(i) = &HFF AndAlso b(i + 1) <> &HDA
            Yield i
            i += 2 + b(i + 2) * 256 + b(i + 3)
        End While
    End Function

    ''' <summary>
    ''' The tags that a TIFF file, or a JPEG file's EXIF segment, holds in its first directory and in
    ''' the EXIF directory that one points to (tag 8769).
    ''' </summary>
    Private Shared Function ReadTiffTags(b As Byte()) As RasterCollection(Of RasterTagMetadata)
        Dim tags As New RasterCollection(Of RasterTagMetadata)
        Dim start = JpegSegments(b).Where(Function(i) b(i + 1) = &HE1 AndAlso System.Text.Encoding.ASCII.GetString(b, i + 4, 4) = "Exif").Select(Function(i) i + 10).FirstOrDefault()
        If b.Length < start + 8 OrElse (b(start) <> &H49 AndAlso b(start) <> &H4D) Then Return tags
        ' "II" orders a number's bytes from the lowest, "MM" from the highest.
        Dim number = Function(at As Integer, size As Integer)
                         Dim v = 0
                         For k = 0 To size - 1
                             v = v Or CInt(b(start + at + k)) << 8 * If(b(start) = &H49, k, size - 1 - k)
                         Next
                         Return v
                     End Function
        Dim directories As New Queue(Of Integer)({number(4, 4)})
        While directories.Count > 0
            Dim d = directories.Dequeue()
            For e = 0 To number(d, 2) - 1
                Dim p = d + 2 + e * 12, id = number(p, 2)
                ' The value's size is its count times the size of its type; up to 4 bytes it is in the entry itself.
                Dim size = number(p + 4, 4) * {0, 1, 1, 2, 4, 8, 1, 1, 2, 4, 8, 4, 8}(Math.Min(number(p + 2, 2), 12))
                If id = &H8769 Then directories.Enqueue(number(p + 8, 4))
                tags.Add(New RasterTagMetadata(id, New ArraySegment(Of Byte)(b, start + If(size <= 4, p + 8, number(p + 8, 4)), size).ToArray()))
            Next
        End While
        Return tags
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

Public Class CodecsImageInfo
    Implements IDisposable

    Friend Sub New(format As RasterImageFormat)
        Me.Format = format
    End Sub

    ''' <summary>
    ''' The file's format; every JPEG file reports Jpeg.
    ''' </summary>
    Public ReadOnly Property Format As RasterImageFormat

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

Public Class CodecsOptions
    Public ReadOnly Property Tiff As New CodecsTiffOptions
End Class

Public Class CodecsTiffOptions
    Public ReadOnly Property Load As New CodecsTiffLoadOptions
End Class

Public Class CodecsTiffLoadOptions
    Public Property IgnoreViewPerspective As Boolean
End Class
