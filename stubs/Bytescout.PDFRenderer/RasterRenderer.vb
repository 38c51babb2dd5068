' Stand-in for the Bytescout PDF renderer (not served by any registry): renders a page of a PDF
' file to a JPEG picture through PDFium (the served Docnet.Core, as PdfViewer does).
Imports System.Drawing
Imports System.Drawing.Imaging
Imports Docnet.Core
Imports Docnet.Core.Converters
Imports Docnet.Core.Models

Public Enum RasterImageFormat
    JPEG = 1
    JPG = 1
End Enum

Public Enum RasterOutputFormat
    JPG = 1
End Enum

Public Class RasterRenderer
    Implements IDisposable
    Private Data As Byte()

    ''' <summary>Name and key are the callers' licence line; the renderer needs none.</summary>
    Public Sub New(RegistrationName As String, RegistrationKey As String)
    End Sub

    Public Sub LoadDocumentFromFile(FileName As String)
        Data = IO.File.ReadAllBytes(FileName)
    End Sub

    ''' <summary>
    ''' Writes page Page (from 0) as a JPEG Width x Height pixels; -1 for one side keeps the page's
    ''' proportions, -1 for both renders at 96 dpi.
    ''' </summary>
    Public Sub Save(FileName As String, Format As RasterImageFormat, Page As Integer, Width As Integer, Height As Integer)
        Dim w, h As Double
        Using doc = DocLib.Instance.GetDocReader(Data, New PageDimensions(1.0)), p = doc.GetPageReader(Page)
            w = p.GetPageWidth()
            h = p.GetPageHeight()
        End Using
        Dim scale = If(Height > 0, Height / h, If(Width > 0, Width / w, 96 / 72))
        Using doc = DocLib.Instance.GetDocReader(Data, New PageDimensions(scale)), p = doc.GetPageReader(Page)
            Dim pw = p.GetPageWidth(), ph = p.GetPageHeight()
            Dim px = p.GetImage(New NaiveTransparencyRemover(255, 255, 255))
            Using bmp As New Bitmap(pw, ph, PixelFormat.Format32bppArgb)
                Dim bd = bmp.LockBits(New Rectangle(0, 0, pw, ph), ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb)
                Runtime.InteropServices.Marshal.Copy(px, 0, bd.Scan0, px.Length)
                bmp.UnlockBits(bd)
                Dim tw = If(Width > 0, Width, pw), th = If(Height > 0, Height, ph)
                Using outBmp As New Bitmap(tw, th, PixelFormat.Format24bppRgb), g = Graphics.FromImage(outBmp)
                    g.Clear(Color.White)
                    g.DrawImage(bmp, 0, 0, tw, th)
                    ' Through a FileStream, which Mono's MONO_IOMAP maps, as libgdiplus would take a
                    ' backslash in the name as part of the file name.
                    Using fs = IO.File.Create(FileName)
                        outBmp.Save(fs, ImageFormat.Jpeg)
                    End Using
                End Using
            End Using
        End Using
    End Sub

    Public Sub RenderPageToFile(Page As Integer, Format As RasterOutputFormat, FileName As String)
        Save(FileName, RasterImageFormat.JPEG, Page, -1, -1)
    End Sub

    ''' <summary>Lets go of the loaded document.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Data = Nothing
    End Sub
End Class
