Imports System.Web.Http
Imports Cyvinex.ModelClass

Namespace Controllers
Public Class SetKanjyaController
    Inherits ApiController

    ''' <summary>
    ''' Saves the posted KanjyaItem as KI plus g.GetPatientNo(KaruteNo) .xml inside the folder for
    ''' that KaruteNo. ReturnBool simply mirrors SaveXmlClass's result, and is False when Kanjya is
    ''' missing. Nothing is logged.
    ''' </summary>
    Public Function PostParm(<FromBody> ld As RequesutData) As ReturnData
        Dim returnValue As New ReturnData
        Dim g As New GlobalRegistry(, True, True)
        Dim BS As BaseSettingInfo = g.BS

        If ld.Kanjya IsNot Nothing Then
            ' The folder comes from KaruteNo while the file name comes from GetPatientNo of the
            ' same value, so both lookups must agree for the file to be found later.
            Dim Name As String = IO.Path.Combine(g.GetPatientFolder(ld.Kanjya.KaruteNo), "KI" & g.GetPatientNo(ld.Kanjya.KaruteNo) & ".xml")
            If GlobalRegistry.NXmlClass.SaveXmlClass(Name, ld.Kanjya, GetType(KanjyaItem)) Then
                returnValue.ReturnBool = True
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
