' Wraps Windows Forms Screen objects so WPF code can list monitors, find the one holding a window,
' and read a monitor's name and rectangles. Each accessor builds a new wrapper, so callers should
' compare wrappers with Equals rather than by reference.
Imports System.Runtime.InteropServices
Public Class WpfScreen
    Dim screen As System.Windows.Forms.Screen

#Region "Public Methods"
    Private Sub New(ByVal screen As System.Windows.Forms.Screen)
        Me.screen = screen
    End Sub

    Public Shared ReadOnly Iterator Property AllScreens() As IEnumerable(Of WpfScreen)
        Get
            ' A fresh wrapper is yielded for each monitor on every enumeration.
            For Each screen As System.Windows.Forms.Screen In System.Windows.Forms.Screen.AllScreens
                Yield New WpfScreen(screen)
            Next
        End Get
    End Property

    ''' <summary>The screen that holds the larger part of the window (its handle must exist).</summary>
    Public Shared Function GetScreenFrom(ByVal window As Window) As WpfScreen
        Return New WpfScreen(System.Windows.Forms.Screen.FromHandle(New System.Windows.Interop.WindowInteropHelper(window).Handle))
    End Function

    Public Shared ReadOnly Property PrimaryScreen() As WpfScreen
        Get
            Return New WpfScreen(System.Windows.Forms.Screen.PrimaryScreen)
        End Get
    End Property

    Public Overloads Function Equals(ByVal wpfScreen As WpfScreen) As Boolean
        ' Wrappers are equal when they hold equal Screen objects; a Nothing argument throws
        ' NullReferenceException.
        Return Me.screen.Equals(wpfScreen.screen)
    End Function
#End Region

#Region "Public Properties"
    Public ReadOnly Property DeviceName() As String
        Get
            Return Me.screen.DeviceName
        End Get
    End Property

    Public ReadOnly Property Bounds() As System.Drawing.Rectangle
        Get
            ' Returned as Windows Forms reports it, with no conversion to WPF units.
            Return screen.Bounds
        End Get
    End Property

    Public ReadOnly Property WorkingArea() As System.Drawing.Rectangle
        Get
            ' Unlike Bounds, this excludes taskbars and docked toolbars.
            Return screen.WorkingArea
        End Get
    End Property

#End Region

End Class
