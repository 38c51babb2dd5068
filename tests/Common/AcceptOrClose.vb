''' <summary>
''' For dialogs that Dialogs does not answer (a folder dialog), or answers otherwise than a test
''' wants (Yes to every question).
''' </summary>
Public Module AcceptOrClose
    ''' <summary>
    ''' Runs Action; every dialog that opens over Owner meanwhile is accepted (its default button)
    ''' when Accept says so, else closed.
    ''' </summary>
    Public Sub Answer(Owner As Form, Action As Action, Accept As Func(Of Form, Boolean))
        Using t As New Timer With {.Interval = 200}
            AddHandler t.Tick, Sub()
                                   For Each o In Application.OpenForms.Cast(Of Form).Where(Function(d) d IsNot Owner).ToList
                                       If Accept(o) Then o.AcceptButton.PerformClick() Else o.Close()
                                   Next
                               End Sub
            t.Start()
            Action()
        End Using
    End Sub
End Module
