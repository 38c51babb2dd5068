''' <summary>
''' The note's scroll viewer. KarteControl pans the note under a finger and zooms it with two, so a
''' manipulation that reaches the viewer's edge is taken here and does not shake the window.
''' </summary>
Public Class ScrollViewerWithTouch
    Inherits ScrollViewer

    Protected Overrides Sub OnManipulationBoundaryFeedback(e As ManipulationBoundaryFeedbackEventArgs)
        e.Handled = True
    End Sub
End Class
