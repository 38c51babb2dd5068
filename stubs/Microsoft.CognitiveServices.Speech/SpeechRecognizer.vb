' Stand-in for the Azure Speech SDK (not served by any registry; the speech service and a
' microphone cannot be had here): a configuration needs a subscription key, and a continuous
' recognizer starts and stops but hears nothing, so it raises no Recognizing or Recognized event.
Public Class SpeechConfig
    Public Property SpeechRecognitionLanguage As String = "en-US"
    Public ReadOnly Property SubscriptionKey As String
    Public ReadOnly Property Region As String

    Private Sub New(Key As String, Region As String)
        SubscriptionKey = Key
        Me.Region = Region
    End Sub

    Public Shared Function FromSubscription(SubscriptionKey As String, Region As String) As SpeechConfig
        If String.IsNullOrEmpty(SubscriptionKey) Then Throw New ArgumentException("A subscription key is needed.", NameOf(SubscriptionKey))
        Return New SpeechConfig(SubscriptionKey, Region)
    End Function
End Class

Public Class SpeechRecognitionResult
    Public Property Text As String = ""
End Class

Public Class SpeechRecognitionEventArgs
    Inherits EventArgs
    Public Property Result As New SpeechRecognitionResult
End Class

Public Class SpeechRecognizer
    Implements IDisposable

    Public Event Recognizing As EventHandler(Of SpeechRecognitionEventArgs)
    Public Event Recognized As EventHandler(Of SpeechRecognitionEventArgs)

    Public Sub New(Config As SpeechConfig, Audio As Audio.AudioConfig)
    End Sub

    Public Function StartContinuousRecognitionAsync() As Task
        Return Task.CompletedTask
    End Function

    Public Function StopContinuousRecognitionAsync() As Task
        Return Task.CompletedTask
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

Namespace Audio
    Public Class AudioConfig
        Public Shared Function FromDefaultMicrophoneInput() As AudioConfig
            Return New AudioConfig
        End Function
    End Class
End Namespace
