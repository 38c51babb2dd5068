Imports System
Imports System.Collections.Generic
Imports System.IO
Imports System.Net.Http
Imports System.Web.Http
Imports System.Xml.Serialization
Imports System.Web
Imports System.Web.Mvc

Public Class KokuController
    Inherits System.Web.Http.ApiController


    ''' <summary>
    ''' Puts in ret.Kok the KOKU record saved for exactly Shinryobi or, with CyokinFlg set, the one
    ''' with the latest Shinryobi of all files; Kok is Nothing when none is found.
    ''' </summary>
    Function PostParm(<FromBody()> ByVal ld As ModelClass.RequesutData) As ModelClass.ReturnData

        Dim ret As New ModelClass.ReturnData

        Dim GR As New GlobalRegistry(False, True, True, False)

        Dim M As KokuItem = Nothing

        If Not ld.CyokinFlg Then
            ' The expected name is KOKU plus Shinryobi as yyyyMMdd, so only that day's file is
            ' read; without it M stays Nothing.
            If File.Exists(System.IO.Path.Combine(GR.GetPatientFolder(ld.PatientNo), "Clinical", "KOKU" & ld.Shinryobi.ToString("yyyyMMdd") & ".xml")) Then
                M = GlobalRegistry.NXmlClass.LoadXmlClass(System.IO.Path.Combine(GR.GetPatientFolder(ld.PatientNo), "Clinical", "KOKU" & ld.Shinryobi.ToString("yyyyMMdd") & ".xml"), GetType(KokuItem))
            End If
        Else
            Dim LI As List(Of KokuItem) = MakeList(GR, ld.PatientNo)
            ' The request's Shinryobi plays no part here, and an empty list makes FirstOrDefault
            ' return Nothing.
            M = LI.OrderByDescending(Function(c) c.Shinryobi).FirstOrDefault

        End If


        ret.Kok = M

        Return ret

    End Function

    ''' <summary>
    ''' Deserializes each KOKU*.xml in the patient's Clinical folder and drops Nothing results; a
    ''' missing folder yields an empty list.
    ''' </summary>
    Private Function MakeList(gr As GlobalRegistry, KNo As String) As List(Of KokuItem)


        Dim CL As New DirectoryInfo(System.IO.Path.Combine(gr.GetPatientFolder(KNo), "Clinical"))

        Dim LI As New List(Of KokuItem)

        If CL.Exists Then
            Dim files() As FileInfo = CL.GetFiles("KOKU*.xml")
            For Each fi As FileInfo In files
                Dim M As KokuItem = GlobalRegistry.NXmlClass.LoadXmlClass(fi.FullName, GetType(KokuItem))
                If M IsNot Nothing Then
                    LI.Add(M)
                End If
            Next
        End If


        Return LI

    End Function


End Class
