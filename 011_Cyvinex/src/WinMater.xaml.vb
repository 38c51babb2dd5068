' DoEvents pushes a nested frame that ExitFrames ends at Background priority, letting
' higher-priority pending dispatcher work run first.
Imports System.Windows.Threading

Public Class WinMater
    Sub New()
        InitializeComponent()
    End Sub
    Sub DoEvents()
        Try
            Dim f As New DispatcherFrame()
            Dispatcher.CurrentDispatcher.BeginInvoke(DispatcherPriority.Background, New DispatcherOperationCallback(AddressOf ExitFrames), f)
            Dispatcher.PushFrame(f)
        Catch ex As Exception

        End Try
    End Sub
    Function ExitFrames(ByVal f As Object) As Object
        CType(f, DispatcherFrame).Continue = False
        Return Nothing
    End Function
End Class
