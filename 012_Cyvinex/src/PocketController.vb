Imports System
Imports System.Collections.Generic
Imports System.IO
Imports System.Net.Http
Imports System.Web.Http
Imports System.Xml.Serialization
Imports System.Web
Imports System.Web.Mvc

Public Class PocketController
    Inherits ApiController

    ''' <summary>
    ''' Returns in retData.Pok a POCKET record whose PMode matches the request's 1, 4 or 6, either
    ''' saved exactly on Shinryobi or, with CyokinFlg set, the latest one on or before it.
    ''' </summary>
    Function PostParm(<FromBody()> ByVal ld As ModelClass.RequesutData) As ModelClass.ReturnData

        Dim retData As New ModelClass.ReturnData
        Dim GR As New GlobalRegistry(False, True, True, False)

        Dim M As PocketItem = Nothing

        If Not ld.CyokinFlg Then
            If File.Exists(System.IO.Path.Combine(gr.GetPatientFolder(ld.PatientNo), "Clinical", "POCKET" & ld.Shinryobi.ToString("yyyyMMdd") & ".xml")) Then
                M = GlobalRegistry.NXmlClass.LoadXmlClass(System.IO.Path.Combine(GR.GetPatientFolder(ld.PatientNo), "Clinical", "POCKET" & ld.Shinryobi.ToString("yyyyMMdd") & ".xml"), GetType(PocketItem))

                If M IsNot Nothing Then
                    ' And binds tighter than Or, so this reads as three mode-and-number pairs; a
                    ' file saved in Mode4 but requested with PMode 6 matches none, and M becomes
                    ' Nothing.
                    If Not (M.PMode = PocketModeEnum.Mode1 And ld.PMode = 1 Or M.PMode = PocketModeEnum.Mode4 And ld.PMode = 4 Or M.PMode = PocketModeEnum.Mode6 And ld.PMode = 6) Then
                        M = Nothing
                    End If
                End If
            End If
        Else
            Dim LI As List(Of PocketItem) = MakeList(GR, ld.PatientNo)
            Dim Pmode As PocketModeEnum
            ' Any other PMode leaves Pmode at its default value 0, which is Mode1.
            Select Case ld.PMode
                Case 1
                    Pmode = PocketModeEnum.Mode1
                Case 4
                    Pmode = PocketModeEnum.Mode4
                Case 6
                    Pmode = PocketModeEnum.Mode6
            End Select
            ' A record must match the mode and have Kensabi on or before Shinryobi; the newest
            ' remaining record wins, or Nothing if none remain.
            M = LI.Where(Function(c) c.PMode = Pmode And c.Kensabi <= ld.Shinryobi).OrderByDescending(Function(c) c.Kensabi).FirstOrDefault

        End If

        retData.Pok = M

        Return retData

    End Function

    ''' <summary>
    ''' Deserializes every POCKET*.xml in the patient's Clinical folder whatever its mode and skips
    ''' Nothing results; the caller filters by mode.
    ''' </summary>
    Private Function MakeList(gr As GlobalRegistry, KNo As String) As List(Of PocketItem)


        Dim CL As New DirectoryInfo(System.IO.Path.Combine(gr.GetPatientFolder(KNo), "Clinical"))

        Dim LI As New List(Of PocketItem)

        If CL.Exists Then
            Dim files() As FileInfo = CL.GetFiles("POCKET*.xml")
            For Each fi As FileInfo In files
                Dim M As PocketItem = GlobalRegistry.NXmlClass.LoadXmlClass(fi.FullName, GetType(PocketItem))
                If M IsNot Nothing Then
                    LI.Add(M)
                End If
            Next
        End If

        Return LI

    End Function

End Class
