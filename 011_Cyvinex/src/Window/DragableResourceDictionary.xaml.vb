Partial Public Class DragableResourceDictionary
    Private Sub Panel_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)
        Dim w = Window.GetWindow(CType(sender, DependencyObject))
        If w IsNot Nothing AndAlso e.ButtonState = MouseButtonState.Pressed Then w.DragMove()
    End Sub
End Class
