''' <summary>
''' Keeps a window's place and size between runs, in HKCU DE\Temp under the name given
''' (&lt;Name&gt;_LEFT, _TOP, _WIDTH, _HEIGHT, _MAX).
''' </summary>
Public Class WindowOperation
    Private ReadOnly Win As Window
    Private ReadOnly Name As String

    Public Sub New(Win As Window, Name As String)
        Me.Win = Win
        Me.Name = Name
    End Sub

    Public Sub SaveWindowPosition()
        Dim r = If(Win.WindowState = WindowState.Normal, New Rect(Win.Left, Win.Top, Win.Width, Win.Height), Win.RestoreBounds)
        Functions.SetRegData(Name & "_LEFT", CInt(r.Left), Microsoft.Win32.RegistryValueKind.DWord)
        Functions.SetRegData(Name & "_TOP", CInt(r.Top), Microsoft.Win32.RegistryValueKind.DWord)
        Functions.SetRegData(Name & "_WIDTH", CInt(r.Width), Microsoft.Win32.RegistryValueKind.DWord)
        Functions.SetRegData(Name & "_HEIGHT", CInt(r.Height), Microsoft.Win32.RegistryValueKind.DWord)
        Functions.SetRegData(Name & "_MAX", If(Win.WindowState = WindowState.Maximized, 1, 0), Microsoft.Win32.RegistryValueKind.DWord)
    End Sub

    ''' <summary>Puts the window back where it was saved; a window never saved stays as it is.</summary>
    Public Sub LoadWindowPosition()
        Dim w = CInt(Functions.GetRegData(Name & "_WIDTH", 0))
        If w <= 0 Then Return
        Win.WindowStartupLocation = WindowStartupLocation.Manual
        Win.Left = CInt(Functions.GetRegData(Name & "_LEFT", 0))
        Win.Top = CInt(Functions.GetRegData(Name & "_TOP", 0))
        Win.Width = w
        Win.Height = CInt(Functions.GetRegData(Name & "_HEIGHT", Win.Height))
        If CInt(Functions.GetRegData(Name & "_MAX", 0)) = 1 Then Win.WindowState = WindowState.Maximized
    End Sub
End Class
