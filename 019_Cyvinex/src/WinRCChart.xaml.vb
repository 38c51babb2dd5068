' Code-behind for a window that builds its XAML content on construction and exposes a settable
' FileName; its Activated and Loaded handlers run no code.
Imports System.Windows

''' <summary>
''' RCChart
''' </summary>
Partial Public Class WinRCChart
    Inherits Window
    Public Property FileName As String

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub WinRCChart_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Activated
    End Sub

    Private Sub WinRCChart_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
    End Sub
End Class
