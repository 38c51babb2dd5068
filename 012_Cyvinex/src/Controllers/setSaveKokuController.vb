Imports System.Web.Http
Imports Cyvinex.ModelClass

Namespace Controllers
Public Class SetSaveKokuController
    Inherits ApiController

    ''' <summary>
    ''' Writes the same KOKU XML and request file as SetKokuController. The only difference is that
    ''' the save log omits the extra 1 and Shinryobi arguments. ReturnBool is True after the XML
    ''' save and drops to False only if the text-file step throws with PrintFlg set.
    ''' </summary>
    Function PostParm(<FromBody> ld As RequesutData) As ReturnData
        Dim returnValue As New ReturnData
        Dim g As New GlobalRegistry(, True, True)
        Dim BS As BaseSettingInfo = g.BS
        If ld.Kok IsNot Nothing Then
            Dim k As String = IO.Path.Combine(g.GetPatientFolder(ld.Kok.KNo), "Clinical\KOKU" & ld.Kok.Shinryobi.ToString("yyyyMMdd") & ".xml")
            If GlobalRegistry.NXmlClass.SaveXmlClass(k, ld.Kok, GetType(KokuItem)) Then
                returnValue.ReturnBool = True
                g.SetLog("TPMobile - Koku", ld.Kok.KNo, , ld.Kok.Shinryobi.ToString("yyyyMMdd") & "のデータを保存しました")
                Try
                    Dim printDir As String = IO.Path.Combine(g.GetBaseFolder(), "TPMobile")
                    If Not IO.Directory.Exists(printDir) Then
                        IO.Directory.CreateDirectory(printDir)
                    End If
                    ' The file is created even when PrintFlg is False and is then empty.
                    ' GetFileName trims only KNo, so the Koku prefix and date always stay in the
                    ' name.
                    Using sw As New IO.StreamWriter(IO.Path.Combine(printDir, "Koku" & ld.Kok.Shinryobi.ToString("yyyyMMdd") & "_" & IO.Path.GetFileName(ld.Kok.KNo) & ".txt"))
                        If ld.PrintFlg Then
                            sw.Write("Print")
                            g.SetLog("TPMobile - Koku", ld.Kok.KNo, , ld.Kok.Shinryobi.ToString("yyyyMMdd") & "印刷指示を出しました")
                        End If
                        sw.Flush()
                        sw.Close()
                    End Using
                Catch ex As Exception
                    ' Every failure is logged, but only with PrintFlg set does it change the
                    ' result.
                    g.SetLog("TPMobile - Koku", ld.Kok.KNo, , ex.Message)
                    If ld.PrintFlg Then
                        returnValue.ReturnBool = False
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
