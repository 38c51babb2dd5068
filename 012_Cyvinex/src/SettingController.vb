Imports System.Net.Http
Imports System.Web.Http
Imports System.Xml.Serialization
Imports System.Web
Imports System.Web.Mvc

Public Class SettingController
    Inherits ApiController

    ''' <summary>
    ''' GET and POST give the same result, GR.BS wrapped in ReturnData.BS.
    ''' </summary>
    <System.Web.Http.HttpGet>
    Function GetValue() As ModelClass.ReturnData
        Dim Ret As New ModelClass.ReturnData
        Dim GR As New GlobalRegistry(False, True, True, False)
        Dim BS As BaseSettingInfo = GR.BS

        Ret.BS = BS

        Return Ret

    End Function

    <System.Web.Http.HttpPost>
    Function PostParm(<FromBody()> ByVal ld As ModelClass.RequesutData) As ModelClass.ReturnData
        Dim Ret As New ModelClass.ReturnData

        Dim GR As New GlobalRegistry(False, True, True, False)
        Dim BS As BaseSettingInfo = GR.BS

        Ret.BS = BS

        Return Ret

    End Function

End Class
