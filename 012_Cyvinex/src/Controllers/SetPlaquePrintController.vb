Imports System.Web.Http
Imports Cyvinex.ModelClass

Namespace Controllers
Public Class SetPlaquePrintController
    Inherits ApiController

    ''' <summary>
    ''' Writes only the Plaque request file, with no XML save. The file holds "Print" plus
    ''' KarutePrintDateString when PrintTouchKaruteFlg is on. Returns True after writing and
    ''' logging, and False when Pla is missing or anything throws.
    ''' </summary>
    Function PostParm(<FromBody> ld As RequesutData) As ReturnData
        Dim returnValue As New ReturnData
        Dim g As New GlobalRegistry(, True, True)
        Dim BS As BaseSettingInfo = g.BS
        If ld.Pla IsNot Nothing Then
            Try
                Dim printDir As String = IO.Path.Combine(g.GetBaseFolder(), "TPMobile")
                If Not IO.Directory.Exists(printDir) Then
                    IO.Directory.CreateDirectory(printDir)
                End If
                ' GetFileName is applied to the whole composed name, so a path separator in KNo
                ' keeps only the text after it. Example: KNo "a\b" turns "Plaque…_a\b.txt" into
                ' "b.txt".
                Using sw As New IO.StreamWriter(IO.Path.Combine(printDir, IO.Path.GetFileName("Plaque" & ld.Pla.Kensabi.ToString("yyyyMMdd") & "_" & ld.Pla.KNo & ".txt")))
                    sw.Write("Print")
                    If BS.PrintTouchKaruteFlg Then
                        sw.Write(ld.KarutePrintDateString)
                    End If

                    sw.Flush()
                    sw.Close()
                    g.SetLog("TPMobile - Plaque", ld.Pla.KNo, , ld.Pla.Kensabi.ToString("yyyyMMdd") & "印刷指示を出しました")
                    returnValue.ReturnBool = True
                End Using
            Catch ex As Exception
                ' Any failure gives False without a log entry, and a partly written file may
                ' remain.
                returnValue.ReturnBool = False
            End Try
        Else
            returnValue.ReturnBool = False
        End If
        Return returnValue
    End Function
End Class
End Namespace
