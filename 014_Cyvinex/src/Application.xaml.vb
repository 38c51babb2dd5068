' Sets process-wide behaviour: a second launch exits at startup, and any unhandled UI-thread
' exception is shown before the application shuts down.
Imports System
Imports System.Windows

Partial Public Class Application
    Private Sub Application_DispatcherUnhandledException(sender As Object, e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs) Handles Me.DispatcherUnhandledException
        MessageBox.Show(e.Exception.ToString)
        ' Marking it handled stops WPF from terminating abruptly, so Shutdown runs normally.
        e.Handled = True
        Me.Shutdown()
    End Sub

    Private Sub Application_Startup(sender As Object, e As System.Windows.StartupEventArgs) Handles Me.Startup
        If SingleInstanceHelper.SingleInstanceApp.Helper.IsFirstInstance = False Then
            System.Environment.Exit(0)
        End If
    End Sub

End Class
