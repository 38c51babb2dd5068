' Stand-in for the ThoughtWorks QR code library (not served by any registry): encodes text as a QR
' code picture, handed on to the served QRCoder. QRCoder picks the encoding mode from the text
' itself (digits only: numeric), so QRCodeEncodeMode is kept only as the callers set it.
Imports System.Drawing
Imports QRCoder

Public Class QRCodeEncoder
    Public Enum ENCODE_MODE
        ALPHA_NUMERIC
        NUMERIC
        [BYTE]
    End Enum

    Public Enum ERROR_CORRECTION
        L
        M
        Q
        H
    End Enum

    Public Property QRCodeEncodeMode As ENCODE_MODE = ENCODE_MODE.BYTE
    Public Property QRCodeErrorCorrect As ERROR_CORRECTION = ERROR_CORRECTION.M
    ''' <summary>The QR version (size) asked for, 1 to 40; a longer text gets the next size that holds it.</summary>
    Public Property QRCodeVersion As Integer = 7
    ''' <summary>Pixels per module.</summary>
    Public Property QRCodeScale As Integer = 4

    ''' <summary>The code as a black-on-white bitmap, with QRCoder's white border of four modules.</summary>
    Public Function Encode(content As String) As Bitmap
        Dim ecc = CType([Enum].Parse(GetType(QRCodeGenerator.ECCLevel), QRCodeErrorCorrect.ToString), QRCodeGenerator.ECCLevel)
        Dim data As QRCodeData
        Using gen As New QRCodeGenerator
            Try
                data = gen.CreateQrCode(content, ecc, requestedVersion:=QRCodeVersion)
            Catch ex As Exceptions.DataTooLongException
                data = gen.CreateQrCode(content, ecc)
            End Try
        End Using
        Dim n = data.ModuleMatrix.Count
        Dim bmp As New Bitmap(n * QRCodeScale, n * QRCodeScale)
        Using g = Graphics.FromImage(bmp)
            g.Clear(Color.White)
            For y = 0 To n - 1
                For x = 0 To n - 1
                    If data.ModuleMatrix(y)(x) Then g.FillRectangle(Brushes.Black, x * QRCodeScale, y * QRCodeScale, QRCodeScale, QRCodeScale)
                Next
            Next
        End Using
        Return bmp
    End Function
End Class
