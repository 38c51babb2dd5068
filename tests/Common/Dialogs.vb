Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' Answers the dialogs that a job opens while a test drives its window: each message box is read
''' (Mono keeps its text in the field msgbox_text) and closed; a file dialog is accepted with the
''' file name set on it before it opened.
''' </summary>
Public Class Dialogs
    Implements IDisposable

    Public ReadOnly Messages As New List(Of String)
    Private ReadOnly Owner As Form
    Private WithEvents Clock As New Timer With {.Interval = 100}

    Public Sub New(ByVal Owner As Form)
        Me.Owner = Owner
        Clock.Start()
    End Sub

    Private Sub Clock_Tick(sender As Object, e As EventArgs) Handles Clock.Tick
        For Each o In Application.OpenForms.Cast(Of Form).Where(Function(x) x IsNot Owner).ToList
            Dim text As FieldInfo = o.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If text IsNot Nothing Then
                Messages.Add(CStr(text.GetValue(o)))
                o.Close()
            ElseIf o.AcceptButton IsNot Nothing Then
                o.AcceptButton.PerformClick()
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Clock.Dispose()
    End Sub
End Class
