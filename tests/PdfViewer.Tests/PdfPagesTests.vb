Imports System.IO
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf
Imports Xunit

''' <summary>What the viewer shows and prints: the pages of a file, rendered by PDFium.</summary>
Public Class PdfPagesTests
    Implements IDisposable

    Private ReadOnly FileName As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".pdf")

    ''' <summary>Writes a PDF of a 200 x 100 point page and a 100 x 200 one, each with a blue 50 point square 10 points from the top left.</summary>
    Private Sub WritePdf()
        Using Doc As New PdfDocument
            For Each Size In {New XSize(200, 100), New XSize(100, 200)}
                Dim Page = Doc.AddPage()
                Page.Width = PdfSharp.Drawing.XUnit.FromPoint(Size.Width)
                Page.Height = PdfSharp.Drawing.XUnit.FromPoint(Size.Height)
                Using G = XGraphics.FromPdfPage(Page)
                    G.DrawRectangle(XBrushes.Blue, 10, 10, 50, 50)
                End Using
            Next
            Doc.Save(FileName)
        End Using
    End Sub

    ''' <summary>B, G, R, A of the pixel at X, Y.</summary>
    Private Shared Function Pixel(Page As PdfPages.PageImage, X As Integer, Y As Integer) As Byte()
        Dim i = (Y * Page.Width + X) * 4
        Return {Page.Pixels(i), Page.Pixels(i + 1), Page.Pixels(i + 2), Page.Pixels(i + 3)}
    End Function

    <Fact>
    Public Sub EveryPageIsRenderedAtTheScale()
        WritePdf()
        Dim Pages = New PdfPages(FileName).Render(2)

        Assert.Equal(2, Pages.Count)
        Assert.Equal({400, 200}, {Pages(0).Width, Pages(0).Height})
        Assert.Equal({200, 400}, {Pages(1).Width, Pages(1).Height})
        For Each Page In Pages
            Assert.Equal(Page.Width * Page.Height * 4, Page.Pixels.Length)
            Dim Square = Pixel(Page, 70, 70)
            Assert.InRange(Square(0), 250, 255)
            Assert.Equal(New Byte() {0, 0, 255}, Square.Skip(1).ToArray())
            Assert.Equal(0, Pixel(Page, 150, 150)(3))
        Next
    End Sub

    ''' <summary>The print windows delete or replace the file they show before they close the viewer.</summary>
    <Fact>
    Public Sub TheFileStaysFreeWhileItIsShown()
        WritePdf()
        Dim Doc As New PdfPages(FileName)
        File.Delete(FileName)

        Assert.Equal(2, Doc.Render(1).Count)
    End Sub

    ''' <summary>LoadFile opens the file before it changes what is shown, so a bad file leaves the last one.</summary>
    <Fact>
    Public Sub AFileThatIsNoPdfThrows()
        File.WriteAllText(FileName, "no pdf")

        Assert.ThrowsAny(Of Exception)(Function() New PdfPages(FileName))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(FileName)
    End Sub
End Class
