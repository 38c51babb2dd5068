' Stand-in for O2S PDF4NET (not served by any registry): documents, pages, template import and
' drawing, handed on to the served PDFsharp. Pages keep their drawing until the document is saved;
' Save builds the PDF with PDFsharp.
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf.IO

Public Enum PDFPageSize
    A3
    A4
    A5
    A6
    A7
End Enum

Public Enum PDFPageOrientation
    Portrait
    Landscape
End Enum

Public Class PDFDocument
    Implements IDisposable

    ''' <summary>Kept for the callers' licence line; PDFsharp needs none.</summary>
    Public Property SerialNumber As String = ""
    Public ReadOnly Property Pages As New List(Of PDFPage)

    Public Sub Save(FileName As String)
        Graphics.Fonts.FontFiles.Register()
        Using doc As New PdfSharp.Pdf.PdfDocument
            For Each p In Pages
                Dim page As PdfSharp.Pdf.PdfPage = If(p.Source Is Nothing, doc.AddPage(), doc.AddPage(p.Source))
                If p.Source Is Nothing Then
                    page.Width = XUnit.FromPoint(p.Width)
                    page.Height = XUnit.FromPoint(p.Height)
                End If
                Using g = XGraphics.FromPdfPage(page)
                    For Each d In p.Canvas.Drawing
                        d(g)
                    Next
                End Using
            Next
            doc.Save(FileName)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

Public Class PDFPage
    ''' <summary>The template page this page was extracted from, Nothing for a blank page.</summary>
    Friend Source As PdfSharp.Pdf.PdfPage
    Public Property Size As PDFPageSize = PDFPageSize.A4
    Public Property Orientation As PDFPageOrientation = PDFPageOrientation.Portrait
    Public ReadOnly Property Canvas As New Graphics.PDFCanvas

    ' ISO A sizes in points: A4 is 595 x 842, each step halves the longer side.
    Private Shared ReadOnly Sides As Double(,) = {{842, 1191}, {595, 842}, {420, 595}, {298, 420}, {210, 298}}

    Public ReadOnly Property Width As Double
        Get
            If Source IsNot Nothing Then Return Source.Width.Point
            Return Sides(Size, If(Orientation = PDFPageOrientation.Landscape, 1, 0))
        End Get
    End Property

    Public ReadOnly Property Height As Double
        Get
            If Source IsNot Nothing Then Return Source.Height.Point
            Return Sides(Size, If(Orientation = PDFPageOrientation.Landscape, 0, 1))
        End Get
    End Property
End Class

Namespace PDFFile
    ''' <summary>A PDF file opened as a template whose pages are copied into new documents.</summary>
    Public Class PDFFile
        Private ReadOnly Doc As PdfSharp.Pdf.PdfDocument

        Private Sub New(doc As PdfSharp.Pdf.PdfDocument)
            Me.Doc = doc
        End Sub

        Public Shared Function FromFile(FileName As String) As PDFFile
            Return New PDFFile(PdfReader.Open(FileName, PdfDocumentOpenMode.Import))
        End Function

        Public ReadOnly Property PagesCount As Integer
            Get
                Return Doc.PageCount
            End Get
        End Property

        Public Function ExtractPage(Index As Integer) As PDFPage
            Return New PDFPage With {.Source = Doc.Pages(Index)}
        End Function
    End Class
End Namespace
