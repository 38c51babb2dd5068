' Stand-in for the LEADTOOLS multimedia assembly (Leadtools.Multimedia), which no package registry
' serves. Capture and playback talk to cameras and video decoders, which are not rebuilt here:
' these are plain stand-ins that let the callers run. The capture control finds one stand-in
' camera whose frames are plain grey pictures, the player opens a file and keeps its play state
' but shows no frames, and the converter copies the file unchanged. Only the members that the
' callers call.
Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms

Public Enum SizeMode
    ActualSize
    Fit
    Stretch
End Enum

Public Enum CaptureMode
    Still
    Video
    Preview
    RecordToFile
    PreviewOnly
End Enum

Public Enum StillFormatType
    Jpeg
End Enum

Public Enum TargetFormatType
    Avi
End Enum

Public Enum PlayState
    NotReady
    Stopped
    Paused
    Running
End Enum

Public Enum PlayStillTap
    FirstFrame
    HighNextSample
End Enum

<Flags>
Public Enum StreamFormatType
    Audio = 1
    Video = 2
End Enum

''' <summary>
''' A device, one of its inputs or formats, or a compressor.
''' </summary>
Public Class Device
    Public Property FriendlyName As String
    Public Property Selected As Boolean
End Class

Public Class VideoCaptureSize
    Inherits Device

    Public Property Width As Integer
    Public Property Height As Integer
End Class

''' <summary>
''' Selection is the index of the selected entry, -1 when none is; setting it selects that one only.
''' </summary>
Public Class DeviceList(Of T As Device)
    Inherits List(Of T)

    Public Property Selection As Integer
        Get
            Return FindIndex(Function(d) d.Selected)
        End Get
        Set(value As Integer)
            For i = 0 To Count - 1
                Item(i).Selected = i = value
            Next
        End Set
    End Property
End Class

Public Class Compressors
    Public ReadOnly Property MJpeg As New Device
End Class

''' <summary>
''' A capture window with one stand-in camera (640×480, no inputs or formats to choose). Once it
''' is selected capture starts; a still is a plain grey frame, and a recording is a video of such
''' frames that Debian's ffmpeg writes to TargetFile until capture stops.
''' </summary>
Public Class CaptureCtrl
    Inherits Control

    Private Capturing As Boolean
    Private Recorder As Process

    Public ReadOnly Property VideoDevices As New DeviceList(Of Device) From {New Device With {.FriendlyName = "Stand-in camera"}}
    Public ReadOnly Property VideoInputs As New DeviceList(Of Device)
    Public ReadOnly Property VideoCaptureSubTypes As New DeviceList(Of Device)
    Public ReadOnly Property VideoCaptureSizes As New DeviceList(Of VideoCaptureSize) From {New VideoCaptureSize With {.Width = 640, .Height = 480}}
    Public ReadOnly Property VideoCompressors As New Compressors
    Public Property VideoWindowSizeMode As SizeMode
    Public Property Preview As Boolean
    Public Property TargetFile As String
    Public Property TargetFormat As TargetFormatType

    Public Sub StartCapture(mode As CaptureMode)
        If VideoDevices.Selection < 0 Then Throw New InvalidOperationException("No capture device is selected.")
        If mode = CaptureMode.RecordToFile Then
            Recorder = Process.Start(New ProcessStartInfo("ffmpeg", "-y -loglevel error -re -f lavfi -i color=c=gray:s=640x480:r=15 -c:v mjpeg -f avi """ & TargetFile & """") With {.UseShellExecute = False, .RedirectStandardInput = True})
        End If
        Capturing = True
    End Sub

    ''' <summary>
    ''' Ends a recording: ffmpeg finishes the file when it reads q.
    ''' </summary>
    Public Sub StopCapture()
        If Recorder IsNot Nothing Then
            Recorder.StandardInput.Write("q")
            Recorder.StandardInput.Close()
            Recorder.WaitForExit()
            Recorder = Nothing
        End If
        Capturing = False
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        StopCapture()
        MyBase.Dispose(disposing)
    End Sub

    Public Sub SaveStillBitmap(fileName As String, format As StillFormatType, quality As Integer, flags As Integer, timeout As Integer)
        Using frame = GetStillImage(timeout), fs = File.Create(fileName)
            frame.Save(fs, Imaging.ImageFormat.Jpeg)
        End Using
    End Sub

    Public Function GetStillImage(timeout As Integer) As Image
        If Not Capturing Then Throw New InvalidOperationException("No capture is running.")
        Dim frame As New Bitmap(640, 480)
        Using g = Graphics.FromImage(frame)
            g.Clear(Color.Gray)
        End Using
        Return frame
    End Function
End Class

''' <summary>
''' A player window. It opens a file and keeps its play state and position, but decodes no frames.
''' </summary>
Public Class PlayCtrl
    Inherits Control

    Private Source As String = ""

    Public Event TrackingPositionChanged As EventHandler(Of TrackingPositionChangedEventArgs)

    Public Property VideoWindowSizeMode As SizeMode
    Public Property PlayCount As Integer
    Public Property StillTap As PlayStillTap
    Public Property CurrentTrackingPosition As Integer
    Public ReadOnly Property State As PlayState

    Public Property SourceFile As String
        Get
            Return Source
        End Get
        Set(value As String)
            If Not File.Exists(value) Then Throw New FileNotFoundException("The video file does not exist.", value)
            Source = value
            _State = PlayState.Stopped
            CurrentTrackingPosition = 0
        End Set
    End Property

    Public Sub Run()
        If State <> PlayState.NotReady Then _State = PlayState.Running
    End Sub

    Public Sub Pause()
        If State <> PlayState.NotReady Then _State = PlayState.Paused
    End Sub

    Public Sub [Stop]()
        If State <> PlayState.NotReady Then _State = PlayState.Stopped
    End Sub

    Public Function GetStillImage(timeout As Integer) As Image
        Throw New NotSupportedException("The player decodes no frames.")
    End Function
End Class

Public Class TrackingPositionChangedEventArgs
    Inherits EventArgs

    Public ReadOnly Property Position As Integer
End Class

''' <summary>
''' A video file converter. No encoder is rebuilt: StartConvert copies the source file to the
''' target unchanged, then reports it done.
''' </summary>
Public Class ConvertCtrl
    Public Event Progress As EventHandler(Of ProgressEventArgs)
    Public Event Complete As EventHandler

    Public Property SourceFile As String
    Public Property TargetFile As String
    Public Property AllowedStreams As StreamFormatType
    Public ReadOnly Property VideoCompressors As New Compressors
    Public Property Preview As Boolean

    Public Sub StartConvert()
        File.Copy(SourceFile, TargetFile, True)
        RaiseEvent Progress(Me, New ProgressEventArgs(100))
        RaiseEvent Complete(Me, EventArgs.Empty)
    End Sub
End Class

Public Class ProgressEventArgs
    Inherits EventArgs

    Friend Sub New(percent As Integer)
        Me.Percent = percent
    End Sub

    Public ReadOnly Property Percent As Integer
End Class

Namespace Common
    Public Enum LockType
        Demo
    End Enum

    ''' <summary>
    ''' Unlocking of the multimedia SDK. The stand-in needs none: the call is accepted and changes
    ''' nothing.
    ''' </summary>
    Public NotInheritable Class MultimediaSupport
        Public Shared Sub UnlockModule(unlockKey As String, type As LockType, password As String)
        End Sub
    End Class
End Namespace
