Imports System.Web.Http
Imports Cyvinex.ModelClass

Namespace Controllers
Public Class SetPocketController
    Inherits ApiController

    ''' <summary>
    ''' Saves the posted PocketItem to Clinical\POCKET plus Kensabi as yyyyMMdd .xml, logging with 1
    ''' and Kensabi as extra arguments, then writes the TPMobile request file. ReturnBool is True
    ''' after a successful save. Only a text-file failure while PrintFlg is set turns it back to
    ''' False.
    ''' </summary>
    Function PostParm(<FromBody> ld As RequesutData) As ReturnData
        Dim returnValue As New ReturnData
        Dim g As New GlobalRegistry(, True, True)
        Dim BS As BaseSettingInfo = g.BS
        If ld.Pok IsNot Nothing Then
            Dim k As String = IO.Path.Combine(g.GetPatientFolder(ld.Pok.KNo), "Clinical\POCKET" & ld.Pok.Kensabi.ToString("yyyyMMdd") & ".xml")
            If GlobalRegistry.NXmlClass.SaveXmlClass(k, ld.Pok, GetType(PocketItem)) Then
                returnValue.ReturnBool = True
                g.SetLog("TPMobile - Pocket", ld.Pok.KNo, , ld.Pok.Kensabi.ToString("yyyyMMdd") & "のデータを保存しました", 1, ld.Pok.Kensabi)
                Try
                    Dim printDir As String = IO.Path.Combine(g.GetBaseFolder(), "TPMobile")
                    If Not IO.Directory.Exists(printDir) Then
                        IO.Directory.CreateDirectory(printDir)
                    End If
                    ' Unlike the Koku endpoints, GetFileName wraps the whole name here. A
                    ' separator in KNo therefore drops the prefix and date too.
                    Using sw As New IO.StreamWriter(IO.Path.Combine(printDir, IO.Path.GetFileName("Pocket" & ld.Pok.Kensabi.ToString("yyyyMMdd") & "_" & ld.Pok.KNo & ".txt")))
                        ' Without PrintFlg, the file is still created but left empty.
                        If ld.PrintFlg Then
                            sw.Write("Print")
                            g.SetLog("TPMobile - Pocket", ld.Pok.KNo, , ld.Pok.Kensabi.ToString("yyyyMMdd") & "印刷指示を出しました")
                        End If
                        sw.Flush()
                        sw.Close()
                    End Using
                Catch ex As Exception
                    ' The failure is logged with its message and turned into False only when
                    ' PrintFlg is set. Otherwise it is ignored entirely.
                    If ld.PrintFlg Then
                        returnValue.ReturnBool = False
                        g.SetLog("TPMobile - Pocket", ld.Pok.KNo, , ld.Pok.Kensabi.ToString("yyyyMMdd") & "印刷指示を出せませんでした: " & ex.Message)
                    End If

                End Try
            Else
                returnValue.ReturnBool = False
            End If
        Else
            returnValue.ReturnBool = False
        End If
        Return returnValue
    End Function

End Class
End Namespace
