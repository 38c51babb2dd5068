''' <summary>
''' Tag of the Image in each picture on a page: the picture's file and record, the tooth code of a
''' tooth-chart picture and its turn in degrees. MakeSaveCollection turns it into a KNImageItem.
''' </summary>
Public Class KNImageTagItem
    Public Property ii As ImageInfomation
    Public Property FileName As String
    Public Property Shishiki As String = ""
    Public Property RotateAngle As Integer
End Class

''' <summary>
''' Tag of each text box and picture on a page: when and by whom it was made and last changed.
''' </summary>
Public Class KNDateItem
    Public Property LastWrite As DateTime
    Public Property Torokubi As DateTime
    Public Property Torokusya As String = ""
    Public Property Koshinsya As String = ""
End Class

''' <summary>
''' Handwriting to recognize with its place among the page's strokes, so that strokes go to the
''' recognizer in the order they were written.
''' </summary>
Public Class KNStrokeOrderItem
    Public Property st As System.Windows.Ink.Stroke
    Public Property no As Integer
End Class

''' <summary>The KN licence request: the clinic's KN licence code and telephone number.</summary>
Public Class KNRequestData
    Public Property pid As String
    Public Property tel As String
End Class

''' <summary>
''' The KN licence answer: rdata, the stretched password of the request when the licence is valid,
''' and ddata, the dictation service key.
''' </summary>
Public Class KNResultData
    Public Property rdata As String
    Public Property ddata As String
End Class
