Imports System.Web.Http
Imports System.Net.Http
Imports Cyvinex.ModelClass
Imports System.IO

Namespace Controllers
''' <summary>
''' Returns a JPEG from under the base folder as base64, together with its vertical resolution,
''' after checking the requested path.
''' </summary>
Public Class getimageController
	Inherits ApiController

    Public Function PostParm(<FromBody()> ByVal ld As Cyvinex.ModelClass.RequesutData) As Cyvinex.ModelClass.ReturnData
        Dim GA As Cyvinex.ModelClass.ReturnData = New Cyvinex.ModelClass.ReturnData

        If String.IsNullOrEmpty(ld.BaseJPG) = True Then
            GA.ReturnBool = False
            Return GA
        End If

        Dim G As GlobalRegistry = New GlobalRegistry(False, True, True, False)
        ' A request may name any path, so only files inside the configured base folder are served.
        If IsUnderFolder(G.GetBaseFolder, ld.BaseJPG) = False Then
            GA.ReturnBool = False
            Return GA
        End If

        If File.Exists(ld.BaseJPG) = False Then
            GA.ReturnBool = False
            Return GA
        End If

        Using fs As FileStream = New FileStream(ld.BaseJPG, FileMode.Open, FileAccess.Read)
            Dim B(fs.Length - 1) As Byte
            Dim nSize As Long = fs.Read(B, 0, fs.Length)

            GA.BASE64 = Convert.ToBase64String(B)

            fs.Close()


            Array.Clear(B, 0, B.Length - 1)



            Using imgSrc As System.Drawing.Image = System.Drawing.Image.FromFile(ld.BaseJPG)
                ' CType rounds the Single DPI value to the nearest Integer; for example, 96.0
                ' gives 96.
                GA.Resolution = CType(imgSrc.VerticalResolution, Integer)
            End Using

        End Using


        GA.ReturnBool = True
        Return GA

    End Function

    ''' <summary>
    ''' Normalizes both paths with GetFullPath so that ".." segments are resolved before a
    ''' case-insensitive prefix test. The added trailing separator keeps "C:\Data" from matching
    ''' "C:\DataOld\x.jpg". Invalid or null paths throw and yield False.
    ''' </summary>
    Friend Shared Function IsUnderFolder(ByVal baseFolder As String, ByVal target As String) As Boolean
        Try
            Dim root As String = Path.GetFullPath(Path.Combine(If(baseFolder, ""), "."))
            If root.EndsWith(Path.DirectorySeparatorChar.ToString()) = False Then
                root = root & Path.DirectorySeparatorChar
            End If
            Dim full As String = Path.GetFullPath(target)
            Return full.StartsWith(root, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
End Namespace
