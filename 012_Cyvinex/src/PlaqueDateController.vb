Imports System
Imports System.Collections.Generic
Imports System.IO
Imports System.Net.Http
Imports System.Web.Http
Imports System.Xml.Serialization
Imports System.Web
Imports System.Web.Mvc

Public Class PlaqueDateController
    Inherits ApiController

    ''' <summary>
    ''' Lists the dates of saved PLAQUE files in ret.SaveDateList, taken from the file names alone
    ''' without opening the files; no Clinical folder gives an empty list.
    ''' </summary>
    Function PostParm(<FromBody()> ByVal ld As ModelClass.RequesutData) As ModelClass.ReturnData

        Dim ret As New ModelClass.ReturnData
        Dim GR As New GlobalRegistry(False, True, True, False)

        ret.SaveDateList = MakeList(GR, ld.PatientNo)

        Return ret

    End Function

    Private Function MakeList(gr As GlobalRegistry, KNo As String) As List(Of DateTime)


        Dim CL As New DirectoryInfo(System.IO.Path.Combine(gr.GetPatientFolder(KNo), "Clinical"))

        Dim LI As New List(Of DateTime)

        If CL.Exists Then
            Dim files() As FileInfo = CL.GetFiles("PLAQUE*.xml")
            For Each fi As FileInfo In files

                Try
                    ' PLAQUE is six characters, so year, month and day start at indices 6, 10 and
                    ' 12 and are joined as yyyy-MM-dd; names that are too short or not numeric
                    ' throw, and the empty Catch skips them.
                    LI.Add(DateTime.Parse(fi.Name.Substring(6, 4) & "-" & fi.Name.Substring(10, 2) & "-" & fi.Name.Substring(12, 2)))
                Catch ex As Exception

                End Try
            Next
        End If

        Return LI

    End Function
End Class
