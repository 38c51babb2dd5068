' Stand-in for the LEADTOOLS image-processing assembly (Leadtools.ImageProcessing), which no
' package registry serves: the commands its callers run, working on the image's pixels. Only the
' members that the callers call.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

''' <summary>
''' Sets every pixel of the image's region (all pixels when it has none) to Color.
''' </summary>
Public Class FillCommand
    Public Property Color As RasterColor

    Public Sub Run(image As RasterImage)
        Dim px = image.ReadPixels()
        For i = 0 To px.Length - 1
            If image.InRegion(i) Then px(i) = Color.Argb
        Next
        image.WritePixels(px)
    End Sub
End Class

Public Enum CombineFastCommandFlags
    ''' <summary>The source pixel replaces the destination pixel.</summary>
    Destination1
    ''' <summary>Each channel becomes the mean of source and destination.</summary>
    OperationAverage
End Enum

''' <summary>
''' Combines the source image (the one Run is given) into DestinationRectangle of DestinationImage,
''' source pixel SourcePoint going to the rectangle's top left. Only source pixels inside the
''' source's region (all when it has none) and inside both images take part.
''' </summary>
Public Class CombineFastCommand
    Public Property DestinationImage As RasterImage
    Public Property DestinationRectangle As LeadRect
    Public Property SourcePoint As LeadPoint
    Public Property Flags As CombineFastCommandFlags

    Public Sub Run(image As RasterImage)
        Dim r = DestinationRectangle, src = image.ReadPixels(), w = image.Width, h = image.Height
        Dim area = Rectangle.Intersect(New Rectangle(r.X, r.Y, r.Width, r.Height), New Rectangle(0, 0, DestinationImage.Width, DestinationImage.Height))
        If area.IsEmpty Then Return
        Dim dst = DestinationImage.ReadPixels(area)
        For y = area.Top To area.Bottom - 1
            Dim sy = y - r.Y + SourcePoint.Y
            If sy < 0 OrElse sy >= h Then Continue For
            For x = area.Left To area.Right - 1
                Dim sx = x - r.X + SourcePoint.X
                Dim s = sy * w + sx, d = (y - area.Y) * area.Width + x - area.X
                If sx < 0 OrElse sx >= w OrElse Not image.InRegion(s) Then Continue For
                If Flags = CombineFastCommandFlags.OperationAverage Then
                    dst(d) = &HFF000000 Or (((src(s) And &HFEFEFE) >> 1) + ((dst(d) And &HFEFEFE) >> 1) + (src(s) And dst(d) And &H10101))
                Else
                    dst(d) = src(s)
                End If
            Next
        Next
        DestinationImage.WritePixels(dst, area)
    End Sub
End Class

''' <summary>
''' Draws the image scaled to the size of DestinationImage, into it: bicubic when Flags is
''' Bicubic, nearest neighbour otherwise.
''' </summary>
Public Class ResizeCommand
    Public Property DestinationImage As RasterImage
    Public Property Flags As RasterSizeFlags

    Public Sub Run(image As RasterImage)
        Using g = Graphics.FromImage(DestinationImage.Bitmap), edges As New ImageAttributes
            g.InterpolationMode = If(Flags = RasterSizeFlags.Bicubic, InterpolationMode.HighQualityBicubic, InterpolationMode.NearestNeighbor)
            g.PixelOffsetMode = PixelOffsetMode.Half
            ' Mirrored edges keep the border pixels from blending with the outside.
            edges.SetWrapMode(WrapMode.TileFlipXY)
            g.DrawImage(image.Bitmap, New Rectangle(0, 0, DestinationImage.Width, DestinationImage.Height),
                        0, 0, image.Width, image.Height, GraphicsUnit.Pixel, edges)
        End Using
    End Sub
End Class

''' <summary>
''' Mirrors the image left to right when Horizontal is set, top to bottom otherwise.
''' </summary>
Public Class FlipCommand
    Public Property Horizontal As Boolean

    Public Sub Run(image As RasterImage)
        image.Turn(If(Horizontal, 0, 2), True)
    End Sub
End Class

''' <summary>
''' Turns the image by Angle hundredths of a degree, clockwise when positive. Only quarter turns
''' are done; the size follows the turn.
''' </summary>
Public Class RotateCommand
    Public Property Angle As Integer

    Public Sub Run(image As RasterImage)
        If Angle Mod 9000 <> 0 Then Throw New NotSupportedException("The stand-in turns images by quarter turns only.")
        image.Turn(Angle \ 9000, False)
    End Sub
End Class
