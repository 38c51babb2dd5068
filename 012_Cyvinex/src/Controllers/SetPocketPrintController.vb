Imports System.Web.Http
Imports Cyvinex.ModelClass

Namespace Controllers
Public Class SetPocketPrintController
    Inherits ApiController
    ''' <summary>
    ''' Writes only the Pocket request file, keyed by Kensabi and KNo, with no XML save. Returns
    ''' True after writing and logging, and False when Pok is missing or anything throws.
    ''' </summary>
    Function PostParm(<FromBody> ld As RequesutData) As ReturnData
        Dim returnValue As New ReturnData
        Dim g As New GlobalRegistry(, True, True)
        Dim BS As BaseSettingInfo = g.BS
        If ld.Pok IsNot Nothing Then
            Try
                Dim printDir As String = IO.Path.Combine(g.GetBaseFolder(), "TPMobile")
                If Not IO.Directory.Exists(printDir) Then
                    IO.Directory.CreateDirectory(printDir)
                End If
                ' As in the plaque version, GetFileName trims the whole composed name. A KNo
                ' containing a separator therefore loses the "Pocket" prefix and date along with
                ' the leading segments.
                Using sw As New IO.StreamWriter(IO.Path.Combine(printDir, IO.Path.GetFileName("Pocket" & ld.Pok.Kensabi.ToString("yyyyMMdd") & "_" & ld.Pok.KNo & ".txt")))
                    sw.Write("Print")
                    ' With PrintTouchKaruteFlg on, KarutePrintDateString follows "Print" on the
                    ' same line.
                    If BS.PrintTouchKaruteFlg Then
                        sw.Write(ld.KarutePrintDateString)
                    End If

                    sw.Flush()
                    sw.Close()
                    g.SetLog("TPMobile - Pocket", ld.Pok.KNo, , ld.Pok.Kensabi.ToString("yyyyMMdd") & "印刷指示を出しました")
                    returnValue.ReturnBool = True
                End Using
            Catch ex As Exception
                returnValue.ReturnBool = False
            End Try

        Else
            returnValue.ReturnBool = False
        End If
        Return returnValue
    End Function
End Class
End Namespace
