Imports System
Imports System.IO
Imports System.Net.Http
Imports System.Web.Http
Imports System.Xml.Serialization
Imports System.Web
Imports System.Web.Mvc

Public Class KokuMasterController
    Inherits System.Web.Http.ApiController

    Function PostParm(<FromBody()> ByVal ld As ModelClass.RequesutData) As ModelClass.ReturnData
        Dim Ret As New ModelClass.ReturnData
        Dim GR As New GlobalRegistry(False, True, True, False)

        Dim KM As KokuMaster

        ' Master\Koku.xml under GR.BaseFolder, the same file KokuImportController reads, is loaded
        ' and returned as is in Ret.KokuMaster; the request body ld is not used.
        KM = GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(GR.BaseFolder, "Master\Koku.xml"), GetType(KokuMaster))
        Ret.KokuMaster = KM
        Return Ret

    End Function

End Class
