Imports Docnet.Core
Imports Docnet.Core.Models

''' <summary>
''' The pages of one PDF file, rendered by PDFium through Docnet.Core. The file is read into memory
''' once, so it stays free to be copied or deleted while it is shown.
''' </summary>
Friend Class PdfPages

    ''' <summary>One rendered page: Width x Height pixels, 4 bytes each in the order B, G, R, A.</summary>
    Friend Class PageImage
        Friend Width As Integer
        Friend Height As Integer
        Friend Pixels As Byte()
    End Class

    Private ReadOnly Data As Byte()

    ''' <summary>Throws if the file cannot be read or is no PDF that PDFium can open.</summary>
    Friend Sub New(FileName As String)
        Data = IO.File.ReadAllBytes(FileName)
        DocLib.Instance.GetDocReader(Data, New PageDimensions(1.0)).Dispose()
    End Sub

    ''' <summary>
    ''' Every page at Scale pixels per PDF point (a point is 1/72 inch). Where the page paints
    ''' nothing its pixels stay transparent; the viewer shows the page on white.
    ''' </summary>
    Friend Function Render(Scale As Double) As List(Of PageImage)
        Dim List As New List(Of PageImage)
        Using Doc = DocLib.Instance.GetDocReader(Data, New PageDimensions(Scale))
            For i As Integer = 0 To Doc.GetPageCount() - 1
                Using Page = Doc.GetPageReader(i)
                    List.Add(New PageImage With {.Width = Page.GetPageWidth(), .Height = Page.GetPageHeight(), .Pixels = Page.GetImage()})
                End Using
            Next
        End Using
        Return List
    End Function
End Class
