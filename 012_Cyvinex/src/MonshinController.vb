Imports System
Imports System.Collections.Generic
Imports System.Net.Http
Imports System.Web.Http
Imports System.Xml.Serialization
Imports System.Web
Imports System.Web.Mvc

Public Class MonshinController
    Inherits ApiController

    <System.Web.Http.HttpPost>
    Function PostParm(<FromBody()> ByVal ld As ModelClass.RequesutData) As ModelClass.ReturnData
        Dim ret As New ModelClass.ReturnData

        ' GR is used here only for its BaseFolder, which NFil.GetFullPath joins with each relative
        ' master path.
        Dim GR As New GlobalRegistry(False, True, True, False)
        ' The four lists come from MonshinS1 to MonshinS4 in the Master directory, each read as a
        ' List(Of BikoMasterItem) into its own field; the request body ld is not consulted.
        ret.SyokuseikatsuSyukan = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(GR.BaseFolder, "Master\MonshinS1.xml"), GetType(List(Of BikoMasterItem)))
        ret.HaburashiSyukan = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(GR.BaseFolder, "Master\MonshinS2.xml"), GetType(List(Of BikoMasterItem)))
        ret.ChiryoOther = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(GR.BaseFolder, "Master\MonshinS3.xml"), GetType(List(Of BikoMasterItem)))
        ret.SyukantekiInryo = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(GR.BaseFolder, "Master\MonshinS4.xml"), GetType(List(Of BikoMasterItem)))

        Return ret
    End Function


End Class
