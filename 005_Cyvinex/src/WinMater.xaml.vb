' Lets code on the UI thread flush pending dispatcher work by pushing a nested frame that a
' background-priority callback then ends.
Partial Public Class WinMater

    Public Sub New()
        InitializeComponent()
    End Sub

    'sub xử lý tạm ngưng 1 thời gian
    Sub DoEvents()
        Try
            Dim f As New System.Windows.Threading.DispatcherFrame()
            ' Background priority lets rendering and input run before the frame ends.
            System.Windows.Threading.Dispatcher.CurrentDispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Background, New System.Windows.Threading.DispatcherOperationCallback(AddressOf ExitFrames), f)
            System.Windows.Threading.Dispatcher.PushFrame(f)
        Catch ex As Exception

        End Try
    End Sub
    Public Function ExitFrames(ByVal f As Object) As Object
        ' Setting Continue to False ends the nested frame pushed in DoEvents.
        CType(f, System.Windows.Threading.DispatcherFrame).[Continue] = False

        Return Nothing
    End Function


End Class
