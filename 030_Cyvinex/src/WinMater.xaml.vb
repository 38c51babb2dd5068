' Provides a DoEvents helper for WPF that lets queued dispatcher work run before the caller
' continues.
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Public Class WinMater

    Sub New()

        ' この呼び出しは、デザイナで必要です。
        InitializeComponent()

    End Sub
    Public Sub DoEvents()
        Try
            Dim frame As New DispatcherFrame
            ' ExitFrames is queued at Background priority, so PushFrame processes pending
            ' higher-priority work, such as rendering, before the frame ends; errors are ignored.
            System.Windows.Threading.Dispatcher.CurrentDispatcher.BeginInvoke _
                (System.Windows.Threading.DispatcherPriority.Background, New DispatcherOperationCallback(AddressOf ExitFrames), frame)
            System.Windows.Threading.Dispatcher.PushFrame(frame)
        Catch ex As Exception

        End Try
    End Sub
    Public Function ExitFrames(ByVal f As Object) As Object
        CType(f, DispatcherFrame).Continue = False
        Return Nothing
    End Function

End Class
