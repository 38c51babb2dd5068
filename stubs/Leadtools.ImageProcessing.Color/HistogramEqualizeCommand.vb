' Stand-in for the LEADTOOLS colour-processing assembly (Leadtools.ImageProcessing.Color), which no
' package registry serves: histogram equalisation on the image's pixels. Only the members that the
' callers call.

Public Enum HistogramEqualizeType
    Gray
End Enum

''' <summary>
''' Spreads the grey levels of the image's region (all pixels when it has none) evenly over 0-255,
''' by their cumulative histogram; the pixels become grey.
''' </summary>
Public Class HistogramEqualizeCommand
    Private ReadOnly Type As HistogramEqualizeType

    Public Sub New(type As HistogramEqualizeType)
        Me.Type = type
    End Sub

    Public Sub Run(image As RasterImage)
        Dim px = image.ReadPixels()
        Dim level = px.Select(Function(p) (((p >> 16) And 255) * 299 + ((p >> 8) And 255) * 587 + (p And 255) * 114) \ 1000).ToArray()
        Dim cdf(255) As Integer
        For i = 0 To px.Length - 1
            If image.InRegion(i) Then cdf(level(i)) += 1
        Next
        For v = 1 To 255
            cdf(v) += cdf(v - 1)
        Next
        Dim first = cdf.FirstOrDefault(Function(c) c > 0), total = cdf(255)
        For i = 0 To px.Length - 1
            If Not image.InRegion(i) OrElse total = first Then Continue For
            Dim g = CInt((cdf(level(i)) - first) * 255L \ (total - first))
            px(i) = &HFF000000 Or g << 16 Or g << 8 Or g
        Next
        image.WritePixels(px)
    End Sub
End Class
