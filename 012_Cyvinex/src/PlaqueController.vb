Imports System
Imports System.Collections.Generic
Imports System.IO
Imports System.Net.Http
Imports System.Web.Http
Imports System.Xml.Serialization
Imports System.Web
Imports System.Web.Mvc

Public Class PlaqueController
    Inherits ApiController

    ''' <summary>
    ''' Returns in ret.Pla either the PLAQUE record saved for exactly Shinryobi or, with CyokinFlg
    ''' set, the latest earlier record; Pla is Nothing when none qualifies.
    ''' </summary>
    Function PostParm(<FromBody()> ByVal ld As ModelClass.RequesutData) As ModelClass.ReturnData

        Dim ret As New ModelClass.ReturnData
        Dim GR As New GlobalRegistry(False, True, True, False)

        Dim M As PlaqueItem = Nothing

        If Not ld.CyokinFlg Then
            ' The file name is PLAQUE followed by Shinryobi formatted as yyyyMMdd, so if that
            ' day's file is missing, M stays Nothing.
            If File.Exists(System.IO.Path.Combine(gr.GetPatientFolder(ld.PatientNo), "Clinical", "PLAQUE" & ld.Shinryobi.ToString("yyyyMMdd") & ".xml")) Then
                M = GlobalRegistry.NXmlClass.LoadXmlClass(System.IO.Path.Combine(GR.GetPatientFolder(ld.PatientNo), "Clinical", "PLAQUE" & ld.Shinryobi.ToString("yyyyMMdd") & ".xml"), GetType(PlaqueItem))
            End If
        Else
            Dim LI As List(Of PlaqueItem) = MakeList(GR, ld.PatientNo)
            ' Only records with Kensabi on or before Shinryobi count, newest first; with Kensabi
            ' on days 3, 8 and 12 and Shinryobi on day 10, the day 8 record is picked.
            M = LI.Where(Function(c) c.Kensabi <= ld.Shinryobi).OrderByDescending(Function(c) c.Kensabi).FirstOrDefault

        End If


        ret.Pla = M

        Return ret

    End Function

    ''' <summary>
    ''' Deserializes each PLAQUE*.xml in the patient's Clinical folder and drops Nothing results; no
    ''' folder gives an empty list.
    ''' </summary>
    Private Function MakeList(gr As GlobalRegistry, KNo As String) As List(Of PlaqueItem)


        Dim CL As New DirectoryInfo(System.IO.Path.Combine(gr.GetPatientFolder(KNo), "Clinical"))

        Dim LI As New List(Of PlaqueItem)

        LI.Clear()

        If CL.Exists Then
            Dim files() As FileInfo = CL.GetFiles("PLAQUE*.xml")
            For Each fi As FileInfo In files
                Dim M As PlaqueItem = GlobalRegistry.NXmlClass.LoadXmlClass(fi.FullName, GetType(PlaqueItem))
                If M IsNot Nothing Then
                    LI.Add(M)
                End If
            Next
        End If

        Return LI

    End Function
End Class
