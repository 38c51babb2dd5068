Imports System.Web.Http
Imports System.Net.Http
Imports Cyvinex.ModelClass
Imports System.IO

Namespace Controllers
''' <summary>
''' Stores an uploaded base64 JPEG for a patient as a new timestamp-named image with a matching
''' ImageInfomation XML record, then logs the save.
''' </summary>
Public Class setimage2Controller
	Inherits ApiController

    Public Function PostParm(<FromBody()> ByVal ld As Cyvinex.ModelClass.RequesutData) As Cyvinex.ModelClass.ReturnData

        Dim GA As Cyvinex.ModelClass.ReturnData = New Cyvinex.ModelClass.ReturnData


        Try
            Dim G As GlobalRegistry = New GlobalRegistry(False, True, True, False)

            If String.IsNullOrEmpty(ld.BASE64) = True Then
                GA.ReturnBool = False
                Return GA
            End If


            ' The record carries today's date and fixed intra-oral picture types, so every upload
            ' through this action is classed the same way.
            Dim TD As ImageInfomation = New ImageInfomation
            TD.ImageDate = (DateAndTime.Today)
            TD.ImageType = ImageTypeEnum.IntraOral
            TD.ExeID = ExeIDEnum.Picture
            TD.KNo = ld.PatientNo

            Dim FN As String


            Dim FT As DateTime = Now
            FN = FT.ToString("yyyyMMddHHmmss")

            Dim D As String = Path.Combine(G.GetPatientFolder(ld.PatientNo), "DE")
            If Directory.Exists(D) = False Then
                Directory.CreateDirectory(D)
            End If
            ' If either file for the current second exists, the name advances one second at a time
            ' until both names are free. DateTime carries the extra second into minutes and
            ' beyond.
            Do While File.Exists(Path.Combine(D, FN & ".jpg")) OrElse File.Exists(Path.Combine(D, FN & ".xml"))
                FT = FT.AddSeconds(1)
                FN = FT.ToString("yyyyMMddHHmmss")
            Loop

            Dim XFile As String
            XFile = Path.Combine(D, FN & ".xml")

            Dim JFile As String
            JFile = Path.Combine(D, FN & ".jpg")

            ' Malformed base64 throws a FormatException, which the outer Catch turns into a False
            ' reply.
            Dim byBuffer() As Byte = System.Convert.FromBase64String(ld.BASE64)
            ' CreateNew throws rather than overwrite if the file appears between the check above
            ' and this call.
            Using fileStream As FileStream = New FileStream(JFile, FileMode.CreateNew, FileAccess.Write)
                fileStream.Write(byBuffer, 0, byBuffer.Length)
                fileStream.Flush()
                fileStream.Close()
            End Using


            ' The JPEG is written first, so an XML record is only saved for an image already on
            ' disk.
            If GlobalRegistry.NXmlClass.SaveXmlClass(XFile, TD, GetType(ImageInfomation), False, G) = False Then
                GA.ReturnBool = False
                Return GA
            End If

            G.SetLog("TPMobile - SetImage2", ld.PatientNo, "", FN & "保存しました。", 0, DateTime.MinValue, "")

            ' A second log entry marks uploads that carry a LocalId.
            If String.IsNullOrEmpty(ld.LocalId) = False Then
                G.SetLog("TPMobile - SetImage", ld.PatientNo, "", FN & "ローカルから取り込まれた画像です。", 0, DateTime.MinValue, "")
            End If

            GA.ReturnBool = True
            Return GA
        Catch ex As Exception
            GA.ReturnBool = False
            Return GA
        End Try

    End Function
End Class
End Namespace
