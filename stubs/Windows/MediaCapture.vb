' Stand-in for the Windows Runtime audio capture (Windows.Media.Capture, not served for .NET
' Framework by any registry): no capture device is found here, so InitializeAsync fails and
' nothing is recorded. The in-memory stream that a recording goes to is a plain memory stream.
' The callers write Windows.Media.Capture and Windows.Storage.Streams, which Visual Basic finds under
' the imported System; a global Windows namespace would hide System.Windows from them, so the
' types stand under System.Windows here.
Imports System.Runtime.CompilerServices

Namespace Global.System.Windows.Media.Capture
    Public Enum StreamingCaptureMode
        AudioAndVideo
        Audio
        Video
    End Enum

    Public Class MediaCaptureInitializationSettings
        Public Property StreamingCaptureMode As StreamingCaptureMode
    End Class

    Public Class MediaCapture
        Implements IDisposable

        Public Function InitializeAsync(Settings As MediaCaptureInitializationSettings) As Task
            Return Task.FromException(New InvalidOperationException("No capture device was found."))
        End Function

        Public Function StartRecordToStreamAsync(Profile As MediaProperties.MediaEncodingProfile, Stream As Storage.Streams.IRandomAccessStream) As Task
            Return Task.FromException(New InvalidOperationException("The capture device is not initialized."))
        End Function

        Public Function StopRecordAsync() As Task
            Return Task.FromException(New InvalidOperationException("The capture device is not initialized."))
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace

Namespace Global.System.Windows.Media.MediaProperties
    Public Enum AudioEncodingQuality
        Auto
        High
        Medium
        Low
    End Enum

    Public Class MediaEncodingProfile
        Public Property Quality As AudioEncodingQuality

        Public Shared Function CreateMp3(Quality As AudioEncodingQuality) As MediaEncodingProfile
            Return New MediaEncodingProfile With {.Quality = Quality}
        End Function
    End Class
End Namespace

Namespace Global.System.Windows.Storage.Streams
    Public Interface IRandomAccessStream
        Inherits IDisposable
    End Interface

    Public Class InMemoryRandomAccessStream
        Implements IRandomAccessStream
        Friend ReadOnly Data As New IO.MemoryStream

        Public Sub Dispose() Implements IDisposable.Dispose
            Data.Dispose()
        End Sub
    End Class
End Namespace

Namespace Global.System.IO
    Public Module WindowsRuntimeStreamExtensions
        ''' <summary>The stream's content, read from its start.</summary>
        <Extension>
        Public Function AsStreamForRead(Stream As Global.System.Windows.Storage.Streams.IRandomAccessStream) As Stream
            Return New MemoryStream(CType(Stream, Global.System.Windows.Storage.Streams.InMemoryRandomAccessStream).Data.ToArray, False)
        End Function
    End Module
End Namespace
