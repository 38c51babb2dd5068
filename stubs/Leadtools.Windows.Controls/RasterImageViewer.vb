' Stand-in for the LEADTOOLS WPF controls assembly (Leadtools.Windows.Controls), which no package
' registry serves: a WPF image element that shows a RasterImage. Only the members that the callers
' call.
Imports System.Drawing.Imaging
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports Leadtools.Drawing

''' <summary>
''' How the viewer sizes its image: Fit scales it to fit the element; 0 shows it at its pixel size.
''' </summary>
Public Enum SizeMode
    Fit = 1
End Enum

''' <summary>
''' Shows Image as a 96-dpi bitmap, so one pixel is one device-independent unit at SizeMode 0.
''' </summary>
Public Class RasterImageViewer
    Inherits System.Windows.Controls.Image

    Private _image As RasterImage

    Public Property Image As RasterImage
        Get
            Return _image
        End Get
        Set(value As RasterImage)
            _image = value
            Source = Nothing
            If value Is Nothing Then Return
            Using bmp = CType(RasterImageConverter.ConvertToImage(value, ConvertToImageOptions.None), System.Drawing.Bitmap)
                Dim data = bmp.LockBits(New System.Drawing.Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadOnly, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                Source = BitmapSource.Create(bmp.Width, bmp.Height, 96, 96, PixelFormats.Bgra32, Nothing, data.Scan0, data.Stride * bmp.Height, data.Stride)
                bmp.UnlockBits(data)
            End Using
        End Set
    End Property

    Public Property SizeMode As SizeMode
        Get
            Return If(Stretch = Stretch.Uniform, SizeMode.Fit, 0)
        End Get
        Set(value As SizeMode)
            Stretch = If(value = SizeMode.Fit, Stretch.Uniform, Stretch.None)
        End Set
    End Property

    ''' <summary>
    ''' The image pixel under a point given in this element's coordinates.
    ''' </summary>
    Public Function PointToImageCoordinates(point As Point) As Point
        If _image Is Nothing OrElse ActualWidth = 0 OrElse ActualHeight = 0 Then Return point
        Return New Point(point.X * _image.Width / ActualWidth, point.Y * _image.Height / ActualHeight)
    End Function
End Class
