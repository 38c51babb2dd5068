Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Password stretching, which the KN licence answer is checked with: SHA-256 of the previous hash,
''' the salt and the password, StretchCount times over, as lower-case hexadecimal.
''' </summary>
Public Class NPassword
    Private Const StretchCount As Integer = 1000

    Public Shared Function GetStretchedPassword(Password As String, Salt As String) As String
        Dim Hash As String = ""
        Using sha As SHA256 = SHA256.Create()
            For i As Integer = 1 To StretchCount
                Hash = String.Concat(sha.ComputeHash(Encoding.UTF8.GetBytes(Hash & Salt & Password)).Select(Function(b) b.ToString("x2")))
            Next
        End Using
        Return Hash
    End Function
End Class
