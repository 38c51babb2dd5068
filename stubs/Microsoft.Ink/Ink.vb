' Stand-in for Microsoft.Ink of the Tablet PC SDK (not served by any registry): an ink object that
' loads strokes saved in Ink Serialized Format, read by WPF's own System.Windows.Ink, and a
' handwriting recognizer context. No handwriting recognizer is installed here: Recognize answers
' ProcessFailed and no result, so callers keep the handwriting as it is.
Imports System.IO

Public Class Ink
    Implements IDisposable

    Public ReadOnly Property Strokes As New Microsoft.Ink.Strokes

    ''' <summary>Adds the strokes of ISF bytes, as saved by a StrokeCollection.</summary>
    Public Sub Load(Data As Byte())
        Using ms As New MemoryStream(Data)
            Strokes.Collection.Add(New System.Windows.Ink.StrokeCollection(ms))
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

Public Class Strokes
    Friend ReadOnly Collection As New System.Windows.Ink.StrokeCollection

    Public ReadOnly Property Count As Integer
        Get
            Return Collection.Count
        End Get
    End Property
End Class

Public Enum RecognitionStatus
    NoError
    ProcessFailed
End Enum

Public Class RecognitionResult
    Public Property TopString As String = ""
End Class

Public Class RecognizerContext
    Implements IDisposable

    Public Property Strokes As Microsoft.Ink.Strokes

    Public Function Recognize(ByRef Status As RecognitionStatus) As RecognitionResult
        Status = RecognitionStatus.ProcessFailed
        Return Nothing
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
