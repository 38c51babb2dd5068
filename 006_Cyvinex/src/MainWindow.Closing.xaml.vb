' Handles the main window's closing: unsaved work on the open record is saved or the close is
' cancelled, the record's lock file is removed, and drawing and text preferences are written to
' the registry. A running recording is stopped before the application shuts down, and the debug
' log is closed last.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime
Imports System.Threading
Imports System.Windows.Threading
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media

Partial Public Class MainWindow
    Inherits System.Windows.Window

    Private Class ButtonItemClass
        Public Property Year As String
        Public Property KbnName As String
        Public Property Lvl As Integer
    End Class

    ''' <summary>
    ''' e.Cancel is set before the first Await, so the cancellation still reaches the window even
    ''' though this handler is Async.
    ''' </summary>
    Private Async Sub MainWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If Me.KI IsNot Nothing Then
            If Not CheckAndSave() Then
                e.Cancel = True
                Return
            End If
            ' The lock file is removed only after saving succeeds; a cancelled close leaves it in
            ' place for the still-open record.
            NFil.FileDelete(Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "Clinical", "KN.lock"))
        End If

        gr.regkey2.SetValue("KarteNoteTantosya", CmbTanto.Text)
        ' Any other colour matches no case and leaves the stored value as it was.
        Select Case BrushColor
            Case Colors.Black
                gr.regkey2.SetValue("KarteNoteTextBorderColor", "BLACK")
            Case Colors.Blue
                gr.regkey2.SetValue("KarteNoteTextBorderColor", "BLUE")
            Case Colors.Red
                gr.regkey2.SetValue("KarteNoteTextBorderColor", "RED")
            Case New Color
                gr.regkey2.SetValue("KarteNoteTextBorderColor", "NONE")
        End Select
        gr.regkey2.SetValue("KarteNoteDrawPenWidth", IC.DrawPenWidth, Microsoft.Win32.RegistryValueKind.DWord)
        gr.regkey2.SetValue("KarteNoteTextFontSize", IC.TextFontSize, Microsoft.Win32.RegistryValueKind.DWord)
        gr.regkey2.SetValue("KarteNoteEraseWidth", IC.EraseWidth, Microsoft.Win32.RegistryValueKind.DWord)
        gr.regkey2.SetValue("KarteNoteShishikiFontSize", ShishikiFontSize, Microsoft.Win32.RegistryValueKind.DWord)
        ' This runs after the close can no longer be cancelled. If stopping takes time, it may
        ' finish after the window has closed, so the application is kept running until it has.
        If IsRecording Then
            Application.Current.ShutdownMode = ShutdownMode.OnExplicitShutdown
            Await StopRecording()
            ' Shutdown must be called here because the explicit shutdown mode no longer ends the
            ' application when the window closes.
            Application.Current.Shutdown()
        End If
        If DebugFlg Then
            LogFileW.Close()
        End If
    End Sub

End Class
