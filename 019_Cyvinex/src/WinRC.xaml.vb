' Code-behind for a window whose constructor only builds its XAML-defined content.
Imports System.Windows

''' <summary>
''' RC
''' </summary>
Partial Public Class WinRC
    Inherits Window

    Public Sub New()
        InitializeComponent()
    End Sub
End Class
