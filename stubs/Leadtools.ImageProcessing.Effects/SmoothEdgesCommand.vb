' Stand-in for the LEADTOOLS effects assembly (Leadtools.ImageProcessing.Effects), which no package
' registry serves: edge smoothing on the image's pixels. Only the members that the callers call.

''' <summary>
''' Softens hard edges: a pixel of the region (all pixels when there is none) whose colour differs
''' from the mean of its eight neighbours by more than Threshold in some channel moves Amount
''' percent of the way to that mean.
''' </summary>
Public Class SmoothEdgesCommand
    Public Property Amount As Integer
    Public Property Threshold As Integer

    Public Sub Run(image As RasterImage)
        Dim src = image.ReadPixels(), dst = CType(src.Clone(), Integer())
        Dim w = image.Width
        Dim neighbours = {-w - 1, -w, -w + 1, -1, 1, w - 1, w, w + 1}
        For y = 1 To image.Height - 2
            For x = 1 To w - 2
                Dim i = y * w + x
                If Not image.InRegion(i) Then Continue For
                Dim result = &HFF000000, edge = False
                For shift = 0 To 16 Step 8
                    Dim sum = 0
                    For Each n In neighbours
                        sum += (src(i + n) >> shift) And 255
                    Next
                    Dim own = (src(i) >> shift) And 255, mean = sum / 8
                    edge = edge OrElse Math.Abs(own - mean) > Threshold
                    result = result Or CInt(own + (mean - own) * Amount / 100) << shift
                Next
                If edge Then dst(i) = result
            Next
        Next
        image.WritePixels(dst)
    End Sub
End Class
