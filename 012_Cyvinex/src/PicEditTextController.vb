Imports System.IO
Imports System.Net.Http
Imports System.Web.Http
Imports System.Xml.Serialization
Imports System.Web
Imports System.Web.Mvc

Public Class PicEditTextController
    Inherits System.Web.Http.ApiController

    Function PostParm() As ModelClass.ReturnData
        Dim Ret As New ModelClass.ReturnData
        Dim GR As New GlobalRegistry(False, True, True, False)

        ' The whole text file is returned as one string, and the Using block closes the reader
        ' even when ReadToEnd throws; this method binds no request body.
        Using sr As StreamReader = New StreamReader(Path.Combine(GR.GetBaseFolder(), "Master\PicEditText.txt"))
            Ret.PicEditText = sr.ReadToEnd()
        End Using

        Return Ret

    End Function

End Class
