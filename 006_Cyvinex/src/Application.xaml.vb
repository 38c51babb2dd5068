''' <summary>
''' The karte note: one window per user. A later start ("KarteNote.exe -c
''' &lt;chart no.&gt;") hands its command line to the running note, which opens that patient, and ends.
''' </summary>
Class Application
    Private Sub Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup
        If Not SingleInstanceHelper.SingleInstanceApp.Helper.IsFirstInstance Then
            Shutdown()
            Return
        End If
        Dim w As New MainWindow
        w.Show()
    End Sub
End Class
