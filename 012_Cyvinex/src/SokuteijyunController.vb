Imports System
Imports System.IO
Imports System.Net.Http
Imports System.Web.Http
Imports System.Xml.Serialization
Imports System.Web
Imports System.Web.Mvc

Public Class SokuteijyunController
    Inherits System.Web.Http.ApiController

    Function PostParm(<FromBody()> ByVal ld As ModelClass.RequesutData) As ModelClass.ReturnData
        Dim ret As New ModelClass.ReturnData
        Dim GR As New GlobalRegistry(False, True, True, False)

        Dim SJI As PocketSokuteijyunInfo

        ' Reads Master\PocketSokuteijyun.xml under GR.BaseFolder and puts whatever LoadXmlClass
        ' returns into ret.Sokuteijyun unchanged; the request body is not used.
        SJI = GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(GR.BaseFolder, "Master\PocketSokuteijyun.xml"), GetType(PocketSokuteijyunInfo))
        ret.Sokuteijyun = SJI
        Return ret

    End Function
End Class
