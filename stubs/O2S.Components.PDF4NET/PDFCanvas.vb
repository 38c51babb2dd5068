' Stand-in for O2S PDF4NET (see PDFDocument.vb): the drawing surface of a page, colours, brushes,
' pens, fonts, images and text layout. Coordinates are points from the top left of the page.
Imports PdfSharp.Drawing
Imports PdfSharp.Fonts

Namespace Graphics
    Public Enum PDFTextAlign
        TopLeft
        TopCenter
        TopRight
        MiddleLeft
        MiddleCenter
        MiddleRight
        BottomLeft
        BottomCenter
        BottomRight
    End Enum

    Public Class PDFRgbColor
        Friend ReadOnly Color As XColor

        Public Sub New(r As Integer, g As Integer, b As Integer)
            Color = XColor.FromArgb(r, g, b)
        End Sub

        Public Sub New(c As System.Drawing.Color)
            Color = XColor.FromArgb(c.R, c.G, c.B)
        End Sub
    End Class

    Public Class PDFBrush
        Friend ReadOnly Brush As XSolidBrush

        Public Sub New(color As PDFRgbColor)
            Brush = New XSolidBrush(color.Color)
        End Sub
    End Class

    Public Class PDFPen
        Friend ReadOnly Pen As XPen

        Public Sub New(color As PDFRgbColor, width As Double)
            Pen = New XPen(color.Color, width)
        End Sub
    End Class

    ''' <summary>What is drawn on one page, replayed by PDFDocument.Save.</summary>
    Public Class PDFCanvas
        Friend ReadOnly Drawing As New List(Of Action(Of XGraphics))

        Public Sub DrawLine(pen As PDFPen, x1 As Double, y1 As Double, x2 As Double, y2 As Double)
            Drawing.Add(Sub(g) g.DrawLine(pen.Pen, x1, y1, x2, y2))
        End Sub

        Public Sub DrawRectangle(pen As PDFPen, x As Double, y As Double, w As Double, h As Double)
            Drawing.Add(Sub(g) g.DrawRectangle(pen.Pen, x, y, w, h))
        End Sub

        Public Sub DrawRectangle(brush As PDFBrush, x As Double, y As Double, w As Double, h As Double)
            Drawing.Add(Sub(g) g.DrawRectangle(brush.Brush, x, y, w, h))
        End Sub

        Public Sub DrawRectangle(brush As PDFBrush, r As System.Drawing.RectangleF)
            DrawRectangle(brush, r.X, r.Y, r.Width, r.Height)
        End Sub

        ''' <summary>The image in the box x, y, w, h, turned by angle degrees about the box centre.</summary>
        Public Sub DrawImage(image As Shapes.PDFImage, x As Double, y As Double, w As Double, h As Double, angle As Double, keep As Shapes.PDFKeepAspectRatio)
            Drawing.Add(Sub(g)
                            Dim xi = image.ToXImage()
                            Dim box As New XRect(x, y, w, h)
                            Dim iw = xi.PointWidth, ih = xi.PointHeight
                            Dim r As XRect
                            Select Case keep
                                Case Shapes.PDFKeepAspectRatio.None
                                    r = box
                                Case Shapes.PDFKeepAspectRatio.Clip
                                    r = New XRect(x, y, iw, ih)
                                Case Else
                                    Dim s = If(keep = Shapes.PDFKeepAspectRatio.OutsideClip, Math.Max(w / iw, h / ih), Math.Min(w / iw, h / ih))
                                    r = New XRect(x + (w - iw * s) / 2, y + (h - ih * s) / 2, iw * s, ih * s)
                            End Select
                            Dim state = g.Save()
                            If angle <> 0 Then g.RotateAtTransform(angle, New XPoint(x + w / 2, y + h / 2))
                            g.IntersectClip(box)
                            g.DrawImage(xi, r)
                            g.Restore(state)
                        End Sub)
        End Sub

        ''' <summary>Text with its top left at x, y; each line break starts a new line.</summary>
        Public Sub DrawText(text As String, font As Fonts.TrueTypeFont, brush As PDFBrush, x As Double, y As Double)
            Drawing.Add(Sub(g)
                            Dim f = font.ToXFont()
                            Dim ly = y
                            For Each line In Split(If(text, "").Replace(vbCrLf, vbLf), vbLf)
                                g.DrawString(line, f, brush.Brush, x, ly, XStringFormats.TopLeft)
                                ly += f.GetHeight()
                            Next
                        End Sub)
        End Sub

        ''' <summary>Text wrapped to the box width and placed in the box as options.Align says.</summary>
        Public Sub DrawTextBox(text As String, font As Fonts.TrueTypeFont, brush As PDFBrush, x As Double, y As Double, w As Double, h As Double, options As Shapes.PDFTextFormatOptions)
            ' The options as they are now: the caller may change the same object for the next box.
            options = CType(options.MemberwiseCloneOf(), Shapes.PDFTextFormatOptions)
            Drawing.Add(Sub(g)
                            Dim f = font.ToXFont()
                            Dim lines = options.Layout(If(text, ""), w, Function(s) g.MeasureString(s, f).Width)
                            Dim lh = f.GetHeight() + options.LineSpacing
                            Dim total = lines.Count * lh - options.LineSpacing
                            Dim a = CInt(options.Align)
                            Dim ly = y + If(a \ 3 = 0, 0, If(a \ 3 = 1, (h - total) / 2, h - total))
                            For Each line In lines
                                Dim lw = g.MeasureString(line, f).Width
                                Dim lx = x + If(a Mod 3 = 0, 0, If(a Mod 3 = 1, (w - lw) / 2, w - lw))
                                g.DrawString(line, f, brush.Brush, lx, ly, XStringFormats.TopLeft)
                                ly += lh
                            Next
                        End Sub)
        End Sub
    End Class
End Namespace

Namespace Graphics.Fonts
    ''' <summary>The face, size and style of a GDI+ font, used through PDFsharp.</summary>
    Public Class TrueTypeFont
        Private ReadOnly Name As String
        Public ReadOnly Property Size As Double
        Private ReadOnly Style As XFontStyleEx

        Public Sub New(font As System.Drawing.Font, embed As Boolean, unicode As Boolean)
            Name = If(font.OriginalFontName, font.Name)
            Size = font.SizeInPoints
            Style = If(font.Bold, XFontStyleEx.Bold, XFontStyleEx.Regular) Or If(font.Italic, XFontStyleEx.Italic, XFontStyleEx.Regular)
        End Sub

        Friend Function ToXFont() As XFont
            Return New XFont(Name, Size, Style, New XPdfFontOptions(PdfSharp.Pdf.PdfFontEncoding.Unicode))
        End Function

        ''' <summary>Width of the text in one line, in points.</summary>
        Public Function MeasureString(Text As String) As Double
            FontFiles.Register()
            Using g = XGraphics.CreateMeasureContext(New XSize(1000, 1000), XGraphicsUnit.Point, XPageDirection.Downwards)
                Return g.MeasureString(Text, ToXFont()).Width
            End Using
        End Function
    End Class

    ''' <summary>
    ''' Finds font files for PDFsharp: the Windows fonts on Windows, elsewhere the TrueType files
    ''' under the usual font folders, a file whose name holds the family name, else a Japanese
    ''' gothic face, else any.
    ''' </summary>
    Friend Class FontFiles
        Implements IFontResolver

        Private Shared Done As Boolean
        Private Shared ReadOnly Fallback As String() = {"ipag", "ipagp", "ipaexg", "fonts-japanese-gothic", "droidsansfallbackfull", "dejavusans"}
        Private ReadOnly Files As New List(Of String)

        Friend Shared Sub Register()
            If Done Then Return
            Done = True
            If Environment.OSVersion.Platform = PlatformID.Win32NT Then
                GlobalFontSettings.UseWindowsFontsUnderWindows = True
            Else
                GlobalFontSettings.FontResolver = New FontFiles
            End If
        End Sub

        Private Sub New()
            Dim home = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile)
            For Each d In {"/usr/share/fonts", "/usr/local/share/fonts", IO.Path.Combine(home, ".fonts"), IO.Path.Combine(home, ".local/share/fonts")}
                If IO.Directory.Exists(d) Then Files.AddRange(IO.Directory.GetFiles(d, "*.ttf", IO.SearchOption.AllDirectories))
            Next
            Files.Sort()
        End Sub

        Public Function ResolveTypeface(familyName As String, isBold As Boolean, isItalic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
            Dim key = familyName.Replace(" ", "").ToLowerInvariant()
            Dim found = Files.FirstOrDefault(Function(f) IO.Path.GetFileNameWithoutExtension(f).ToLowerInvariant() = key)
            For Each n In Fallback
                If found IsNot Nothing Then Exit For
                found = Files.FirstOrDefault(Function(f) IO.Path.GetFileNameWithoutExtension(f).ToLowerInvariant() = n)
            Next
            found = If(found, Files.FirstOrDefault)
            Return If(found Is Nothing, Nothing, New FontResolverInfo(found))
        End Function

        Public Function GetFont(faceName As String) As Byte() Implements IFontResolver.GetFont
            Return IO.File.ReadAllBytes(faceName)
        End Function
    End Class
End Namespace

Namespace Graphics.Shapes
    Public Enum PDFKeepAspectRatio
        None
        [True]
        Always
        AspectFit
        ScaleInside
        All
        Expand
        Clip
        OutsideClip
    End Enum

    ''' <summary>A picture from a file or a GDI+ image.</summary>
    Public Class PDFImage
        Private ReadOnly Data As Byte()

        Public Sub New(FileName As String)
            Data = IO.File.ReadAllBytes(FileName)
        End Sub

        Public Sub New(img As System.Drawing.Image)
            Data = Png(img)
        End Sub

        ''' <summary>Size of the picture in pixels.</summary>
        Public ReadOnly Property Width As Integer
            Get
                Using img = System.Drawing.Image.FromStream(New IO.MemoryStream(Data))
                    Return img.Width
                End Using
            End Get
        End Property
        Public ReadOnly Property Height As Integer
            Get
                Using img = System.Drawing.Image.FromStream(New IO.MemoryStream(Data))
                    Return img.Height
                End Using
            End Get
        End Property

        Private Shared Function Png(img As System.Drawing.Image) As Byte()
            Using ms As New IO.MemoryStream
                img.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
                Return ms.ToArray()
            End Using
        End Function

        ''' <summary>JPEG and PNG go in as they are; other formats are turned into PNG first.</summary>
        Friend Function ToXImage() As XImage
            Try
                Return XImage.FromStream(New IO.MemoryStream(Data))
            Catch ex As Exception
                Using img = System.Drawing.Image.FromStream(New IO.MemoryStream(Data))
                    Return XImage.FromStream(New IO.MemoryStream(Png(img)))
                End Using
            End Try
        End Function
    End Class

    Public Class PDFTextFormatOptions
        Public Property Align As Graphics.PDFTextAlign = Graphics.PDFTextAlign.TopLeft
        ''' <summary>Breaks inside a word (or a run of text without spaces) that is wider than the box.</summary>
        Public Property BreakLongWords As Boolean = False
        ''' <summary>Keeps runs of spaces; otherwise they shrink to one and lines start without one.</summary>
        Public Property KeepWhiteSpaces As Boolean = False
        ''' <summary>Extra points between lines.</summary>
        Public Property LineSpacing As Double = 0

        ''' <summary>The text broken into lines no wider than width, as measure measures them.</summary>
        Friend Function MemberwiseCloneOf() As Object
            Return MemberwiseClone()
        End Function

        Friend Function Layout(text As String, width As Double, measure As Func(Of String, Double)) As List(Of String)
            Dim lines As New List(Of String)
            For Each para In Split(text.Replace(vbCrLf, vbLf), vbLf)
                If Not KeepWhiteSpaces Then para = System.Text.RegularExpressions.Regex.Replace(para, " {2,}", " ").Trim()
                Dim line = ""
                For Each word In System.Text.RegularExpressions.Regex.Split(para, "(?<= )")
                    If measure(line & word) <= width OrElse line = "" AndAlso Not BreakLongWords Then
                        line &= word
                        Continue For
                    End If
                    If line <> "" Then lines.Add(line.TrimEnd()) : line = ""
                    For Each ch In word
                        If BreakLongWords AndAlso line <> "" AndAlso measure(line & ch) > width Then lines.Add(line) : line = ""
                        line &= ch
                    Next
                Next
                lines.Add(If(KeepWhiteSpaces, line, line.TrimEnd()))
            Next
            Return lines
        End Function
    End Class
End Namespace
