' Stand-in for the LEADTOOLS multimedia assembly (Leadtools.Multimedia), which no package registry
' serves. Capture and playback talk to cameras and video decoders, which are not rebuilt here:
' these are plain stand-ins that let the callers run. The capture control finds no device, the
' player opens a file and keeps its play state and position but shows no frames (a still taken
' from it is the file's real frame at that position, which Debian's ffmpeg decodes), and the
' converter copies the file unchanged. Only the members that the callers call.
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
''' A capture window. No capture device is found, so its lists stay empty and capture cannot start.
''' </summary>
Public Class CaptureCtrl
    Inherits Control

    Public ReadOnly Property VideoDevices As New DeviceList(Of Device)
    Public ReadOnly Property VideoInputs As New DeviceList(Of Device)
    Public ReadOnly Property VideoCaptureSubTypes As New DeviceList(Of Device)
    Public ReadOnly Property VideoCaptureSizes As New DeviceList(Of VideoCaptureSize)
    Public ReadOnly Property VideoCompressors As New Compressors
    Public Property VideoWindowSizeMode As SizeMode
    Public Property Preview As Boolean
    Public Property TargetFile As String
    Public Property TargetFormat As TargetFormatType

    Public Sub StartCapture(mode As CaptureMode)
        Throw New InvalidOperationException("No capture device is selected.")
    End Sub

    Public Sub StopCapture()
    End Sub

    Public Sub SaveStillBitmap(fileName As String, format As StillFormatType, quality As Integer, flags As Integer, timeout As Integer)
        Throw New InvalidOperationException("No capture is running.")
    End Sub

    Public Function GetStillImage(timeout As Integer) As Image
        Throw New InvalidOperationException("No capture is running.")
    End Function
End Class

''' <summary>
''' A player window. It opens a file and keeps its play state and position, but shows no frames;
''' GetStillImage decodes the one at the position.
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

    ''' <summary>
    ''' Closes the open file.
    ''' </summary>
    Public Sub ResetSource()
        Source = ""
        _State = PlayState.NotReady
    End Sub

    ''' <summary>
    ''' The frame shown at the tracking position, which runs from 0 to 10000 over the file's length
    ''' (read by Debian's ffprobe): Debian's ffmpeg decodes from a second before it and hands on the
    ''' last frame that has started by then. Throws when no file is open or no frame comes.
    ''' </summary>
    Public Function GetStillImage(timeout As Integer) As Image
        If State = PlayState.NotReady Then Throw New InvalidOperationException("No video file is open.")
        Dim Length As Double = Double.Parse(New StreamReader(Output("ffprobe", "-v error -show_entries format=duration -of csv=p=0 """ & Source & """")).ReadToEnd, Globalization.CultureInfo.InvariantCulture)
        Dim At As Double = Length * CurrentTrackingPosition / 10000
        Dim Frame As MemoryStream = Output("ffmpeg", String.Format(Globalization.CultureInfo.InvariantCulture, "-v error -copyts -ss {0} -t 2 -i ""{1}"" -vf ""select=lte(t\,{2}),reverse"" -frames:v 1 -f image2pipe -c:v bmp -", Math.Max(0, At - 1), Source, At + 0.0001))
        If Frame.Length = 0 Then Throw New InvalidOperationException("No frame at this position.")
        Return New Bitmap(Frame)
    End Function

    Private Shared Function Output(Program As String, Arguments As String) As MemoryStream
        Dim Result As New MemoryStream
        Using p = Process.Start(New ProcessStartInfo(Program, Arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            p.StandardOutput.BaseStream.CopyTo(Result)
            p.WaitForExit()
        End Using
        Result.Position = 0
        Return Result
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
