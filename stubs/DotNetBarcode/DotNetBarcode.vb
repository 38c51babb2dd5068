' Stand-in for the DotNetBarcode component, which no registry serves: the QR code that part 038
' draws is handed on to ZXing.Net (NuGet). Only what the callers use is here.
Imports System.Drawing

Public Class DotNetBarcode
    Public Enum Types
        QRCode
    End Enum

    Public Property Type As Types

    ''' <summary>Check digits belong to linear codes; a QR code has none to print.</summary>
    Public Property PrintCheckDigitChar As Boolean

    ''' <summary>Draws the code for Data into the rectangle X, Y, Width, Height of g.</summary>
    Public Sub WriteBar(ByVal Data As String, ByVal X As Single, ByVal Y As Single, ByVal Width As Single, ByVal Height As Single, ByVal g As Graphics)
        Dim w As New ZXing.BarcodeWriter With {.Format = ZXing.BarcodeFormat.QR_CODE,
            .Options = New ZXing.Common.EncodingOptions With {.Width = CInt(Width), .Height = CInt(Height), .Margin = 0}}
        Using b As Bitmap = w.Write(Data)
            g.DrawImage(b, X, Y, Width, Height)
        End Using
    End Sub
End Class
