' Holds one drawn line: its points as single-precision coordinates and its stroke width.
Namespace ModelClass
Public Class LineItem
    Public Property A As Integer
    Public Property R As Integer
    Public Property G As Integer
    Public Property B As Integer

    Public Property LinePointItem As List(Of System.Drawing.PointF)
    Public Property StrokeWidth As Single
End Class
End Namespace
