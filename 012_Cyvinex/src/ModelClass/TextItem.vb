Namespace ModelClass
Public Class TextItem
    Public Property A As Integer
    Public Property R As Integer
    Public Property G As Integer
    Public Property B As Integer

    ''' <summary>
    ''' Drawn on the picture with its baseline at Y, the font size above it.
    ''' </summary>
    Public Property text As String
    Public Property X As Single
    Public Property Y As Single
    Public Property Size As Single
End Class
End Namespace
