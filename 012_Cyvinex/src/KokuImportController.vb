Imports System
Imports System.Collections.Generic
Imports System.IO
Imports System.Net.Http
Imports System.Web.Http
Imports System.Xml.Serialization
Imports System.Web
Imports System.Web.Mvc

Public Class KokuImportController
    Inherits ApiController

    ''' <summary>
    ''' Sets a code in each of 32 cells of Kanjya.Shishiki from the patient's newest KOKU record and
    ''' the Koku master; ReturnBool becomes True only after all 32 are written.
    ''' </summary>
    Function PostParm(<FromBody()> ByVal ld As ModelClass.RequesutData) As ModelClass.ReturnData
        Dim Ret As New ModelClass.ReturnData
        Ret.Kanjya = ld.Kanjya

        Dim GR As New GlobalRegistry(False, True, True, False)
        ' The patient folder is found by ld.Kanjya.KaruteNo, not by PatientNo as the other Koku
        ' endpoints do.
        Dim CL As New DirectoryInfo(System.IO.Path.Combine(GR.GetPatientFolder(ld.Kanjya.KaruteNo), "Clinical"))
        Dim myList As New List(Of KokuItem)
        Dim M As KokuItem = Nothing
        myList.Clear()
        If CL.Exists Then
            Dim files() As FileInfo = CL.GetFiles("KOKU*.xml")
            For Each fi As FileInfo In files
                Dim X As KokuItem = GlobalRegistry.NXmlClass.LoadXmlClass(fi.FullName, GetType(KokuItem))
                If X IsNot Nothing Then
                    myList.Add(X)
                End If
            Next
            ' The record with the greatest Shinryobi is used; with no folder, no loadable file or
            ' no master file, Ret returns early with Shishiki unchanged and ReturnBool not set.
            M = myList.OrderByDescending(Function(c) c.Shinryobi).FirstOrDefault
            If M Is Nothing Then
                Return Ret
            End If
        Else
            Return Ret
        End If

        Dim KM As KokuMaster
        If NFil.FileExt(NFil.GetFullPath(GR.BaseFolder, "Master\Koku.xml")) Then
            KM = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(GR.BaseFolder, "Master\Koku.xml"), GetType(KokuMaster))
        Else
            Return Ret
        End If

        ' nn packs two digits, with days as tens and num as units, so days 3 and num 5 give 35;
        ' the loops cover 11-18, 21-28, 31-38 and 41-48.
        For days As Integer = 1 To 4
            For num As Integer = 1 To 8
                Dim nn As Integer = days * 10 + num
                Dim I As Integer = 1

                Select Case M.Main(nn).Mode
                    Case KokuItem.BlockModeEnum.Naifuku
                        ' Naifuku, Gaiyo and Tonpuku share one pattern: a positive ID found in the
                        ' master with ByokiKbn 2 raises the code to 3, 3 and 6; a zero or unknown
                        ' ID, or any other ByokiKbn, keeps the base 1, 2 or 4.
                        If (M.Main(nn).C > 0) Then
                            Dim X As KokuMasterItem = KM.Items.Where(Function(c) c.ID = M.Main(nn).C).FirstOrDefault
                            If (X Is Nothing) Then
                                I = 1
                            ElseIf (X.ByokiKbn = 2) Then
                                I = 3
                            Else
                                I = 1
                            End If
                        Else
                            I = 1
                        End If
                    Case KokuItem.BlockModeEnum.Gaiyo
                        If (M.Main(nn).C > 0) Then
                            Dim X As KokuMasterItem = KM.Items.Where(Function(c) c.ID = M.Main(nn).C).FirstOrDefault
                            If (X Is Nothing) Then
                                I = 2
                            ElseIf (X.ByokiKbn = 2) Then
                                I = 3
                            Else
                                I = 2
                            End If
                        Else
                            I = 2
                        End If
                    Case KokuItem.BlockModeEnum.Tonpuku
                        ' Tonpuku looks up the master by Imp instead of C.
                        If (M.Main(nn).Imp > 0) Then
                            Dim X As KokuMasterItem = KM.Items.Where(Function(c) c.ID = M.Main(nn).Imp).FirstOrDefault
                            If (X Is Nothing) Then
                                I = 4
                            ElseIf (X.ByokiKbn = 2) Then
                                I = 6
                            Else
                                I = 4
                            End If
                        Else
                            I = 4
                        End If
                    Case KokuItem.BlockModeEnum.Hanmaifuku
                        ' Hanmaifuku gives 7 or 1 depending on KokuHanmaifukuKessonMode on GR.BS,
                        ' with no master lookup.
                        If (GR.BS.KokuHanmaifukuKessonMode) Then
                            I = 7
                        Else
                            I = 1
                        End If
                    Case KokuItem.BlockModeEnum.Comment
                        I = 7
                    Case KokuItem.BlockModeEnum.Shujyutsu
                        I = 7
                    Case KokuItem.BlockModeEnum.Syukan
                        I = 5
                    Case KokuItem.BlockModeEnum.Summary
                        I = 7
                End Select
                ' Every cell is overwritten, so the values these 32 entries had in the request's
                ' Kanjya do not survive.
                Ret.Kanjya.Shishiki(nn) = I
            Next
        Next

        Ret.ReturnBool = True
        Return Ret

    End Function
End Class
