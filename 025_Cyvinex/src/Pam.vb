' Locates the device's serial port by scanning Plug and Play entities through WMI, and converts a
' raw reading into a scaled value with one of two cubic polynomials chosen by mode. Both functions
' are shared and keep no state.
Imports System.Management

Public Class Pam

    Private Const PamDeviceName As String = "Cyvinex-Pam"

    Public Enum PamMode
        Mode7
        Mode13
    End Enum

    Public Event ValueChanged(ByVal Value As Integer, ByVal RealValue As Integer)
    Public Event GetMessage()

    ''' <summary>
    ''' Returns the port from the first entity in enumeration order whose name matches, or an empty
    ''' string when none does.
    ''' </summary>
    Public Shared Function GetPamPortName() As String
        Using mos As New ManagementClass("Win32_PnPEntity")
            Using moc As ManagementObjectCollection = mos.GetInstances()
                For Each mo As ManagementObject In moc
                    Using mo
                        Dim deviceName As String = CStr(mo.GetPropertyValue("Name"))
                        If Not String.IsNullOrEmpty(deviceName) Then
                            ' The port text must not start the name; a match such as "Cyvinex-Pam (COM3)"
                            ' yields "COM3".
                            If deviceName.IndexOf("(COM") > 0 AndAlso deviceName.IndexOf(PamDeviceName) >= 0 Then
                                Dim Index As Integer = deviceName.IndexOf("(COM")
                                ' Keeps everything from "(COM" to the end and removes the
                                ' parentheses.
                                Return Replace(Replace(deviceName.Substring(Index), "(", ""), ")", "")
                            End If
                        End If
                    End Using
                Next
            End Using
        End Using
        Return ""
    End Function

    Public Shared Function GetValue(ByVal Mode As PamMode, ByVal RealValue As Integer) As Integer
        Dim value As Integer
        If Mode = PamMode.Mode7 Then
            ' At RealValue 0 this gives 6.82, which rounds to 7; Mode13 gives 12.53, which rounds
            ' to 13.
            value = CInt(Math.Round(-0.0000000465 * RealValue ^ 3 + 0.0000454502 * RealValue ^ 2 - 0.0262522715 * RealValue + 6.8207355542, MidpointRounding.AwayFromZero))
        Else
            value = CInt(Math.Round(-0.0000000338 * RealValue ^ 3 + 0.0000518149 * RealValue ^ 2 - 0.0380982619 * RealValue + 12.5280581938, MidpointRounding.AwayFromZero))
        End If
        ' Large readings can drive the cubic negative, so results are clamped at zero.
        If value < 0 Then
            value = 0
        End If
        Return value
    End Function

End Class
