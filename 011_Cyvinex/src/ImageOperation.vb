Imports System.Drawing.Imaging

''' <summary>
''' Picture operations of the brightness/contrast dialog and the ink control, on GDI+ images. The
''' adjustments return a new image and leave the one passed in unchanged.
''' </summary>
Public Class ImageOperation

    ''' <summary>The image as a WPF BitmapImage, decoded at once so the image may be disposed.</summary>
    Public Shared Function GetBitmapImage(img As System.Drawing.Image) As BitmapImage
        Using ms As New IO.MemoryStream()
            img.Save(ms, ImageFormat.Png)
            ms.Position = 0
            Dim bi As New BitmapImage
            bi.BeginInit()
            bi.CacheOption = BitmapCacheOption.OnLoad
            bi.StreamSource = ms
            bi.EndInit()
            Return bi
        End Using
    End Function

    ''' <summary>Adds value (-255 to 255) to each colour channel.</summary>
    Public Shared Function Brightness(img As System.Drawing.Image, value As Double) As System.Drawing.Image
        Dim b = CSng(value / 255)
        Return Apply(img, New ColorMatrix(New Single()() {
            New Single() {1, 0, 0, 0, 0}, New Single() {0, 1, 0, 0, 0}, New Single() {0, 0, 1, 0, 0},
            New Single() {0, 0, 0, 1, 0}, New Single() {b, b, b, 0, 1}}))
    End Function

    ''' <summary>
    ''' Stretches each channel about mid grey by (100 + value) / 100: 0 keeps the image, -100 makes
    ''' it flat grey, 100 doubles the contrast.
    ''' </summary>
    Public Shared Function Contrast(img As System.Drawing.Image, value As Double) As System.Drawing.Image
        Dim c = CSng(Math.Max(0, (100 + value) / 100))
        Dim t = (1 - c) / 2
        Return Apply(img, New ColorMatrix(New Single()() {
            New Single() {c, 0, 0, 0, 0}, New Single() {0, c, 0, 0, 0}, New Single() {0, 0, c, 0, 0},
            New Single() {0, 0, 0, 1, 0}, New Single() {t, t, t, 0, 1}}))
    End Function

    ''' <summary>
    ''' A copy W wide and H high; a size of 0 follows the other side's ratio. Nothing when both are
    ''' 0 or the image already has that size.
    ''' </summary>
    Public Shared Function Resize(img As System.Drawing.Image, W As Integer, H As Integer) As System.Drawing.Image
        If W = 0 AndAlso H = 0 Then Return Nothing
        If W = 0 Then W = Math.Max(1, CInt(img.Width * H / img.Height))
        If H = 0 Then H = Math.Max(1, CInt(img.Height * W / img.Width))
        If W = img.Width AndAlso H = img.Height Then Return Nothing
        Dim bmp As New System.Drawing.Bitmap(W, H)
        Using g = System.Drawing.Graphics.FromImage(bmp)
            g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
            g.DrawImage(img, 0, 0, W, H)
        End Using
        Return bmp
    End Function

    Private Shared Function Apply(img As System.Drawing.Image, cm As ColorMatrix) As System.Drawing.Image
        Dim bmp As New System.Drawing.Bitmap(img.Width, img.Height)
        Using g = System.Drawing.Graphics.FromImage(bmp), ia As New ImageAttributes
            ia.SetColorMatrix(cm)
            g.DrawImage(img, New System.Drawing.Rectangle(0, 0, img.Width, img.Height), 0, 0, img.Width, img.Height, System.Drawing.GraphicsUnit.Pixel, ia)
        End Using
        Return bmp
    End Function
End Class
