' Converts a video's .avi counterpart into an MJPEG-compressed .avi in a target folder, shows
' progress in a bar and closes the window when done. The Loaded handler reads gr, KI, i and
' TargetDir, so callers must set them before showing the window. Progress events update the bar
' and pump the dispatcher, and the Complete event closes the window.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Shapes

Public Class WinConvert
    Property gr As GlobalRegistry
    Property BS As BaseSettingInfo

    Public KI As KanjyaItem

    Property i As NImageList.ImageListItem
    Property TargetDir As String

    Friend WithEvents cvt As New Leadtools.Multimedia.ConvertCtrl

    ''' <summary>
    ''' Pushes a nested dispatcher frame that ExitFrames ends at Background priority, so
    ''' higher-priority queued work such as rendering runs first; any exception is discarded.
    ''' </summary>
    Public Sub DoEvents()
        Try
            Dim frame As New System.Windows.Threading.DispatcherFrame()
            System.Windows.Threading.Dispatcher.CurrentDispatcher.BeginInvoke( _
                System.Windows.Threading.DispatcherPriority.Background, _
                New System.Windows.Threading.DispatcherOperationCallback(AddressOf ExitFrames), frame)
            System.Windows.Threading.Dispatcher.PushFrame(frame)
        Catch ex As Exception
        End Try
    End Sub
    Public Function ExitFrames(ByVal f As Object) As Object
        DirectCast(f, System.Windows.Threading.DispatcherFrame).[Continue] = False

        Return Nothing
    End Function


    Private Sub cvt_Complete(sender As Object, e As EventArgs) Handles cvt.Complete
        Me.Close()
    End Sub

    Private Sub Convert_Progress(sender As Object, e As Leadtools.Multimedia.ProgressEventArgs) Handles cvt.Progress
        ' The percent goes straight into the bar; DoEvents then lets it repaint while conversion
        ' continues.
        PB.Value = e.percent
        Me.DoEvents()

    End Sub

    Private Sub WinConvert_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        ' The target name joins the image date as year-month-day, a space, the patient number, the
        ' file-name-safe patient name and the source base name in parentheses.
        Dim fn1 As String
        Dim fn2 As String

        Dim DiName As String
        DiName = Me.TargetDir

        '変換先
        fn1 = NFil.GetFullPath(DiName, i.ImageInfo.ImageDate.ToString("yyyy-MM-dd") & " " & _
                               gr.GetPatientNo(Me.KI.KaruteNo) & NStr.ReplaceFileName(Me.KI.KanjyaMei) & "(" & _
                               System.IO.Path.GetFileNameWithoutExtension(i.FileName) & ").avi")
        '変換元
        fn2 = NFil.GetFullPath(System.IO.Path.GetDirectoryName(i.FileName), System.IO.Path.GetFileNameWithoutExtension(i.FileName) & ".avi")
        ' If the source .avi is missing, the conversion cannot start, so the window closes here.
        If NFil.FileExt(fn2) = False Then
            Me.Close()
            Exit Sub
        End If
        cvt.SourceFile = fn2
        cvt.TargetFile = fn1
        cvt.AllowedStreams = CType(2, Leadtools.Multimedia.StreamFormatType)
        cvt.VideoCompressors.MJpeg.Selected = True
        cvt.Preview = False

        ' The Complete event then closes the window through cvt_Complete.
        cvt.StartConvert()
    End Sub
End Class
