' Stand-in for the LEADTOOLS TWAIN assembly (Leadtools.Twain), which no package registry serves.
' TWAIN talks to scanners, which are not rebuilt here: the one caller (part 005's scan button)
' starts a session and acquires pages, and this plain stand-in finds no TWAIN source, so Startup
' throws and the caller's own error handling takes over.

Public Enum TwainStartupFlags
    None
End Enum

Public Enum TwainUserInterfaceFlags
    None
    Show
End Enum

Public Class TwainException
    Inherits Exception
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class

''' <summary>A page that the scanner delivered.</summary>
Public Class TwainAcquirePageEventArgs
    Inherits EventArgs
    Public Property Image As Leadtools.RasterImage
End Class

Public Class TwainSession
    ''' <summary>Raised for each scanned page during Acquire.</summary>
    Public Event AcquirePage(sender As Object, e As TwainAcquirePageEventArgs)

    Public Sub Startup(handle As IntPtr, manufacturer As String, productFamily As String, version As String, application As String, flags As TwainStartupFlags)
        Throw New TwainException("TWAINソースがありません")
    End Sub

    Public Function Acquire(flags As TwainUserInterfaceFlags) As Integer
        Throw New TwainException("TWAINソースがありません")
    End Function

    Public Sub Shutdown()
    End Sub
End Class
