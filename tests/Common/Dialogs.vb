Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' Answers, while a click runs, the dialogs that it opens: a message box with its OK or Yes button,
''' an input box with the next of Inputs, a file dialog with its accept button (taking the file name
''' set on it before it opened), a FrmLog by closing it (one shown without waiting is read when the
''' dialogs end). Seen keeps each message, input prompt and log text in the order they came.
''' </summary>
Public Class Dialogs
    Implements IDisposable

    Public ReadOnly Seen As New List(Of String)
    Private ReadOnly Inputs As Queue(Of String)
    Private ReadOnly Main As Form
    Private WithEvents Tick As New Timer With {.Interval = 100}

    Public Sub New(Main As Form, ParamArray Inputs As String())
        Me.Main = Main
        Me.Inputs = New Queue(Of String)(Inputs)
        Tick.Start()
    End Sub

    Private Sub Answer(sender As Object, e As EventArgs) Handles Tick.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(o) o IsNot Main AndAlso o.Visible).ToList
            Dim Message As FieldInfo = f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If TypeOf f Is FrmLog Then
                Seen.Add(DirectCast(f, FrmLog).Txt.Text)
                f.Close()
                Continue For
            ElseIf Message IsNot Nothing Then
                Seen.Add(CStr(Message.GetValue(f)))
            ElseIf Inputs.Count > 0 Then
                Seen.Add(f.Controls.OfType(Of Label).First.Text)
                f.Controls.OfType(Of TextBox).First.Text = Inputs.Dequeue
            Else
                f.AcceptButton.PerformClick()
                Continue For
            End If
            f.Controls.OfType(Of Button).First(Function(b) b.Text = "OK" OrElse b.Text = "Yes").PerformClick()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Tick.Dispose()
        For Each f As FrmLog In Application.OpenForms.OfType(Of FrmLog).ToList
            Seen.Add(f.Txt.Text)
            f.Close()
        Next
    End Sub
End Class
