''' <summary>
''' The suite's PDF viewer: shows every page of a file, each fitted to the view, one under the
''' other, and prints them. Pages are rendered by PDFium (Docnet.Core, see PdfPages).
''' </summary>
Partial Public Class PdfViewer

    ''' <summary>Screen pages are rendered at 2 pixels a point (144 dpi), printed ones at 300 dpi.</summary>
    Private Const ScreenDpi As Double = 144
    Private Const PrintDpi As Double = 300
    Private Const PageGap As Double = 8

    Private Doc As PdfPages
    ''' <summary>The first page is wider than high: it is printed in landscape.</summary>
    Private Landscape As Boolean
    Private _FileName As String = ""

    ''' <summary>The file shown, or "" when none is.</summary>
    Public ReadOnly Property FileName As String
        Get
            Return _FileName
        End Get
    End Property

    ''' <summary>
    ''' Shows the file's pages. A file that cannot be read or opened throws, and the file shown
    ''' before stays.
    ''' </summary>
    Public Sub LoadFile(FileName As String)
        Dim NewDoc As New PdfPages(FileName)
        Dim Images = NewDoc.Render(ScreenDpi / 72)
        Pages.Children.Clear()
        For Each Page In Images
            Pages.Children.Add(New Border With {.Background = Brushes.White, .HorizontalAlignment = HorizontalAlignment.Center, .Margin = New Thickness(PageGap),
                                                .Child = New Image With {.Source = ToBitmap(Page, ScreenDpi), .Stretch = Stretch.Uniform}})
        Next
        Doc = NewDoc
        Landscape = Images.Count > 0 AndAlso Images(0).Width > Images(0).Height
        _FileName = FileName
        FitPages()
        Scr.ScrollToTop()
    End Sub

    ''' <summary>Shows nothing and lets the file go.</summary>
    Public Sub Close()
        Pages.Children.Clear()
        Doc = Nothing
        _FileName = ""
    End Sub

    ''' <summary>Asks for the printer and copies, then prints every page; nothing when no file is shown.</summary>
    Public Sub PrintWithDialog()
        If Doc Is Nothing Then Return
        Dim Dlg = NewPrintDialog()
        If Dlg.ShowDialog() = True Then PrintTo(Dlg)
    End Sub

    ''' <summary>Prints every page on the default printer; nothing when no file is shown.</summary>
    Public Sub Print()
        If Doc Is Nothing Then Return
        PrintTo(NewPrintDialog())
    End Sub

    ''' <summary>A print dialog on the default printer, turned to landscape when the first page is wider than high.</summary>
    Private Function NewPrintDialog() As PrintDialog
        Dim Dlg As New PrintDialog
        If Landscape Then Dlg.PrintTicket.PageOrientation = PageOrientation.Landscape
        Return Dlg
    End Function

    Private Sub PrintTo(Dlg As PrintDialog)
        Dim Fixed As New FixedDocument
        For Each Page In Doc.Render(PrintDpi / 72)
            Dim Bmp = ToBitmap(Page, PrintDpi)
            Dim Sheet As New FixedPage With {.Width = Bmp.Width, .Height = Bmp.Height}
            Sheet.Children.Add(New Image With {.Source = Bmp, .Width = Bmp.Width, .Height = Bmp.Height})
            Fixed.Pages.Add(New PageContent With {.Child = Sheet})
        Next
        Dlg.PrintDocument(Fixed.DocumentPaginator, IO.Path.GetFileName(_FileName))
    End Sub

    Private Shared Function ToBitmap(Page As PdfPages.PageImage, Dpi As Double) As BitmapSource
        Dim Bmp = BitmapSource.Create(Page.Width, Page.Height, Dpi, Dpi, PixelFormats.Bgra32, Nothing, Page.Pixels, Page.Width * 4)
        Bmp.Freeze()
        Return Bmp
    End Function

    ''' <summary>Each page is as high as the view at most, so a whole page is seen at once.</summary>
    Private Sub FitPages()
        For Each Page As FrameworkElement In Pages.Children
            Page.MaxHeight = Math.Max(Scr.ActualHeight - 2 * PageGap, PageGap)
        Next
    End Sub

    Private Sub Scr_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Scr.SizeChanged
        FitPages()
    End Sub
End Class
