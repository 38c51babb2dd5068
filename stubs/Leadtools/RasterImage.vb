' Stand-in for the LEADTOOLS imaging SDK's core assembly (Leadtools), which no package registry
' serves. Written from its callers (parts 001, 005, 009, 010, 016, 019, 020, 028, 032) with only the
' members they call. A RasterImage keeps its pixels in a 32-bit System.Drawing bitmap (libgdiplus
' under Mono) and may carry a region, the pixels that image commands act on.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Public Class RasterImage
    Implements IDisposable

    Friend Bitmap As Bitmap
    ''' <summary>
    ''' The region, one flag per pixel row by row; Nothing when the image has none, and then
    ''' commands act on every pixel. A region may also hold no pixel at all.
    ''' </summary>
    Friend Mask As Boolean()
    Private ReadOnly Palette As RasterColor()

    ''' <summary>
    ''' A new image of the given size, all black. The bit depth is kept for BitsPerPixel; the pixels
    ''' are held at 32 bits whatever it is.
    ''' </summary>
    Public Sub New(flags As RasterMemoryFlags, width As Integer, height As Integer, bitsPerPixel As Integer,
                   order As RasterByteOrder, viewPerspective As RasterViewPerspective, palette As RasterColor(),
                   userData As IntPtr, userDataLength As Long)
        Me.New(New Bitmap(width, height, PixelFormat.Format32bppArgb), bitsPerPixel, palette)
        Using g = Graphics.FromImage(Bitmap)
            g.Clear(Color.Black)
        End Using
        Me.Order = order
        Me.ViewPerspective = viewPerspective
    End Sub

    Private Sub New(bitmap As Bitmap, bitsPerPixel As Integer, palette As RasterColor())
        Me.Bitmap = bitmap
        Me.BitsPerPixel = bitsPerPixel
        Me.Palette = palette
    End Sub

    ''' <summary>
    ''' A copy of any System.Drawing image, with its bit depth and, for indexed images, its palette.
    ''' </summary>
    Friend Shared Function FromImage(source As Image) As RasterImage
        Dim palette As RasterColor() = Nothing
        If (source.PixelFormat And PixelFormat.Indexed) <> 0 Then
            palette = source.Palette.Entries.Select(Function(c) New RasterColor(c.R, c.G, c.B)).ToArray()
        End If
        Return New RasterImage(New Bitmap(source), Image.GetPixelFormatSize(source.PixelFormat), palette)
    End Function

    Public ReadOnly Property BitsPerPixel As Integer
    Public ReadOnly Property Order As RasterByteOrder
    Public ReadOnly Property ViewPerspective As RasterViewPerspective

    Public ReadOnly Property Width As Integer
        Get
            Return Bitmap.Width
        End Get
    End Property

    Public ReadOnly Property Height As Integer
        Get
            Return Bitmap.Height
        End Get
    End Property

    Public ReadOnly Property ImageWidth As Integer
        Get
            Return Bitmap.Width
        End Get
    End Property

    Public ReadOnly Property ImageHeight As Integer
        Get
            Return Bitmap.Height
        End Get
    End Property

    Public Function GetPalette() As RasterColor()
        Return Palette
    End Function

    ''' <summary>
    ''' The pixels of area (the whole image when it is empty) as 32-bit ARGB values, row by row.
    ''' The whole bitmap is locked: libgdiplus misplaces the rows of a part locked alone.
    ''' </summary>
    Friend Function ReadPixels(Optional area As Rectangle = Nothing) As Integer()
        If area.IsEmpty Then area = New Rectangle(0, 0, Width, Height)
        Dim px(area.Width * area.Height - 1) As Integer
        Dim data = Bitmap.LockBits(New Rectangle(0, 0, Width, Height), ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
        For y = 0 To area.Height - 1
            Marshal.Copy(data.Scan0 + (area.Y + y) * data.Stride + area.X * 4, px, y * area.Width, area.Width)
        Next
        Bitmap.UnlockBits(data)
        Return px
    End Function

    Friend Sub WritePixels(px As Integer(), Optional area As Rectangle = Nothing)
        If area.IsEmpty Then area = New Rectangle(0, 0, Width, Height)
        Dim data = Bitmap.LockBits(New Rectangle(0, 0, Width, Height), ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb)
        For y = 0 To area.Height - 1
            Marshal.Copy(px, y * area.Width, data.Scan0 + (area.Y + y) * data.Stride + area.X * 4, area.Width)
        Next
        Bitmap.UnlockBits(data)
    End Sub

    ''' <summary>
    ''' Turns the pixels clockwise by quarterTurns quarter turns, then mirrors them left to right when
    ''' mirror is set. (libgdiplus leaves Bitmap.RotateFlip's flips undone, so it is not used.)
    ''' </summary>
    Friend Sub Turn(quarterTurns As Integer, mirror As Boolean)
        Dim w = Width, h = Height, px = ReadPixels(), out(px.Length - 1) As Integer
        Dim turns = (quarterTurns Mod 4 + 4) Mod 4
        Dim nw = If(turns Mod 2 = 0, w, h), nh = If(turns Mod 2 = 0, h, w)
        For y = 0 To nh - 1
            For x = 0 To nw - 1
                Dim sx = If(mirror, nw - 1 - x, x)
                Select Case turns
                    Case 0 : out(y * nw + x) = px(y * w + sx)
                    Case 1 : out(y * nw + x) = px((h - 1 - sx) * w + y)
                    Case 2 : out(y * nw + x) = px((h - 1 - y) * w + w - 1 - sx)
                    Case 3 : out(y * nw + x) = px(sx * w + w - 1 - y)
                End Select
            Next
        Next
        If nw <> w Then
            Bitmap.Dispose()
            Bitmap = New Bitmap(nw, nh, PixelFormat.Format32bppArgb)
        End If
        WritePixels(out)
    End Sub

    ''' <summary>
    ''' True when pixel number index (row by row) is one that commands act on.
    ''' </summary>
    Friend Function InRegion(index As Integer) As Boolean
        Return Mask Is Nothing OrElse Mask(index)
    End Function

#Region "Region"
    Public ReadOnly Property HasRegion As Boolean
        Get
            Return Mask IsNot Nothing
        End Get
    End Property

    Public Sub MakeRegionEmpty()
        Mask = Nothing
    End Sub

    Public Sub AddRectangleToRegion(xform As RasterRegionXForm, rc As LeadRect, combineMode As RasterRegionCombineMode)
        CombineRegion(Shape(xform, Function(x, y) x >= rc.X AndAlso x < rc.X + rc.Width AndAlso y >= rc.Y AndAlso y < rc.Y + rc.Height), combineMode)
    End Sub

    ''' <summary>
    ''' The ellipse inscribed in rc; a pixel belongs to it when its centre does.
    ''' </summary>
    Public Sub AddEllipseToRegion(xform As RasterRegionXForm, rc As LeadRect, combineMode As RasterRegionCombineMode)
        Dim rx = rc.Width / 2, ry = rc.Height / 2
        CombineRegion(Shape(xform, Function(x, y) ((x + 0.5 - rc.X - rx) / rx) ^ 2 + ((y + 0.5 - rc.Y - ry) / ry) ^ 2 <= 1), combineMode)
    End Sub

    ''' <summary>
    ''' The polygon through points, filled by fillMode (Winding, or 0 for alternate).
    ''' </summary>
    Public Sub AddPolygonToRegion(xform As RasterRegionXForm, points As LeadPoint(), fillMode As LeadFillMode, combineMode As RasterRegionCombineMode)
        Dim w = Width, h = Height, px As Integer()
        Using drawn As New Bitmap(w, h, PixelFormat.Format32bppArgb), g = Graphics.FromImage(drawn)
            g.FillPolygon(Brushes.White, points.Select(Function(p) New Point(p.X, p.Y)).ToArray(),
                          If(fillMode = LeadFillMode.Winding, Drawing2D.FillMode.Winding, Drawing2D.FillMode.Alternate))
            px = New RasterImage(drawn, 32, Nothing).ReadPixels()
        End Using
        CombineRegion(Shape(xform, Function(x, y) x < w AndAlso y < h AndAlso px(y * w + x) <> 0), combineMode)
    End Sub

    ''' <summary>
    ''' The pixels whose red, green and blue equal color's.
    ''' </summary>
    Public Sub AddColorToRegion(color As RasterColor, combineMode As RasterRegionCombineMode)
        Dim px = ReadPixels(), w = Width
        CombineRegion(Shape(Nothing, Function(x, y) (px(y * w + x) And &HFFFFFF) = (color.Argb And &HFFFFFF)), combineMode)
    End Sub

    Public Function GetRegion(xform As RasterRegionXForm) As RasterRegion
        Dim w = Width
        Return New RasterRegion(w, Height, Shape(xform, Function(x, y) InRegion(y * w + x)))
    End Function

    ''' <summary>
    ''' Combines region, laid on this image at the same pixel positions, into this image's region.
    ''' </summary>
    Public Sub SetRegion(xform As RasterRegionXForm, region As RasterRegion, combineMode As RasterRegionCombineMode)
        CombineRegion(Shape(xform, Function(x, y) x < region.Width AndAlso y < region.Height AndAlso region.Mask(y * region.Width + x)), combineMode)
    End Sub

    ''' <summary>
    ''' One flag per pixel: whether the pixel, moved back by the xform's offsets, is inside.
    ''' </summary>
    Private Function Shape(xform As RasterRegionXForm, inside As Func(Of Integer, Integer, Boolean)) As Boolean()
        Dim dx = If(xform Is Nothing, 0, xform.XOffset), dy = If(xform Is Nothing, 0, xform.YOffset)
        Dim w = Width, h = Height, m(w * h - 1) As Boolean
        For y = 0 To h - 1
            For x = 0 To w - 1
                m(y * w + x) = x - dx >= 0 AndAlso y - dy >= 0 AndAlso inside(x - dx, y - dy)
            Next
        Next
        Return m
    End Function

    Private Sub CombineRegion(m As Boolean(), combineMode As RasterRegionCombineMode)
        For i = 0 To m.Length - 1
            Select Case combineMode
                Case RasterRegionCombineMode.SetNot : m(i) = Not m(i)
                Case RasterRegionCombineMode.And : m(i) = m(i) AndAlso Mask IsNot Nothing AndAlso Mask(i)
                Case RasterRegionCombineMode.Or : m(i) = m(i) OrElse (Mask IsNot Nothing AndAlso Mask(i))
            End Select
        Next
        Mask = m
    End Sub
#End Region

    Public Sub Dispose() Implements IDisposable.Dispose
        Bitmap.Dispose()
    End Sub
End Class
