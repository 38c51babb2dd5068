' Stand-in for the Windows API Code Pack's shell objects (not served by any registry): the shell's
' extra-large thumbnail of a file, at most 1024 pixels a side. Pictures are scaled, a PDF shows its
' first page (PDFium through the served Docnet.Core), a video its first frame (Debian's ffmpeg),
' and any other file the icon of its type: a page with the file's extension on it.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports Docnet.Core
Imports Docnet.Core.Converters
Imports Docnet.Core.Models

Public Class ShellObject
    Implements IDisposable
    Public ReadOnly Property Path As String
    Public ReadOnly Property Thumbnail As ShellThumbnail

    Protected Sub New(Path As String)
        Me.Path = Path
        Thumbnail = New ShellThumbnail(Path)
    End Sub

    ''' <summary>The stand-in holds no shell item to release.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

Public Class ShellFile
    Inherits ShellObject

    Private Sub New(Path As String)
        MyBase.New(Path)
    End Sub

    Public Shared Function FromFilePath(Path As String) As ShellFile
        If Not IO.File.Exists(Path) Then Throw New IO.FileNotFoundException("The file does not exist.", Path)
        Return New ShellFile(IO.Path.GetFullPath(Path))
    End Function
End Class

Public Class ShellThumbnail
    Private Const Size As Integer = 1024
    Private ReadOnly File As String

    Friend Sub New(File As String)
        Me.File = File
    End Sub

    Public ReadOnly Property ExtraLargeBitmap As Bitmap
        Get
            Dim ext = IO.Path.GetExtension(File).ToLowerInvariant
            Select Case ext
                Case ".jpg", ".jpeg", ".png", ".bmp", ".gif", ".tif", ".tiff"
                    Using img = Image.FromFile(File)
                        Return Fit(img)
                    End Using
                Case ".pdf"
                    Return PdfPage()
                Case ".mp4", ".mpg", ".mpeg", ".avi", ".flv", ".mov", ".wmv", ".avchd", ".m2ts", ".mts", ".mkv"
                    Return VideoFrame()
                Case Else
                    Return TypeIcon(ext)
            End Select
        End Get
    End Property

    Private Shared Function Fit(img As Image) As Bitmap
        Dim scale = Math.Min(1.0, Size / Math.Max(img.Width, img.Height))
        Dim bmp As New Bitmap(Math.Max(1, CInt(img.Width * scale)), Math.Max(1, CInt(img.Height * scale)), PixelFormat.Format24bppRgb)
        Using g = Graphics.FromImage(bmp)
            g.Clear(Color.White)
            g.DrawImage(img, 0, 0, bmp.Width, bmp.Height)
        End Using
        Return bmp
    End Function

    Private Function PdfPage() As Bitmap
        Dim data = IO.File.ReadAllBytes(File)
        Using doc = DocLib.Instance.GetDocReader(data, New PageDimensions(Size, Size)), p = doc.GetPageReader(0)
            Dim w = p.GetPageWidth(), h = p.GetPageHeight()
            Dim px = p.GetImage(New NaiveTransparencyRemover(255, 255, 255))
            Using bmp As New Bitmap(w, h, PixelFormat.Format32bppArgb)
                Dim bd = bmp.LockBits(New Rectangle(0, 0, w, h), ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb)
                System.Runtime.InteropServices.Marshal.Copy(px, 0, bd.Scan0, px.Length)
                bmp.UnlockBits(bd)
                Return Fit(bmp)
            End Using
        End Using
    End Function

    Private Function VideoFrame() As Bitmap
        Dim png = IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString("N") & ".png")
        Dim si As New ProcessStartInfo("ffmpeg", "-y -loglevel error -i """ & File & """ -frames:v 1 """ & png & """") With {.UseShellExecute = False}
        Try
            Using p As Process = Process.Start(si)
                p.WaitForExit()
            End Using
            If Not IO.File.Exists(png) Then Throw New InvalidOperationException("No frame could be read from " & File)
            Using img = Image.FromFile(png)
                Return Fit(img)
            End Using
        Finally
            If IO.File.Exists(png) Then IO.File.Delete(png)
        End Try
    End Function

    Private Shared Function TypeIcon(ext As String) As Bitmap
        Dim bmp As New Bitmap(256, 256, PixelFormat.Format24bppRgb)
        Using g = Graphics.FromImage(bmp), f As New Font(FontFamily.GenericSansSerif, 36, FontStyle.Bold), sf As New StringFormat With {.Alignment = StringAlignment.Center}
            g.Clear(Color.White)
            g.FillPolygon(Brushes.WhiteSmoke, {New Point(48, 16), New Point(168, 16), New Point(208, 56), New Point(208, 240), New Point(48, 240)})
            g.DrawPolygon(Pens.Gray, {New Point(48, 16), New Point(168, 16), New Point(208, 56), New Point(208, 240), New Point(48, 240)})
            g.DrawLines(Pens.Gray, {New Point(168, 16), New Point(168, 56), New Point(208, 56)})
            g.DrawString(ext.TrimStart("."c).ToUpperInvariant, f, Brushes.DimGray, New RectangleF(48, 112, 160, 60), sf)
        End Using
        Return bmp
    End Function
End Class
