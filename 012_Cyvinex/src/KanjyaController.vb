''' <summary>
''' Returns a ReturnData whose Kanjya is whatever g.GetKanjya yields for the posted PatientNo,
''' passing True as its second argument; the other fields are left at their defaults.
''' </summary>
Public Class KanjyaController
    Inherits System.Web.Http.ApiController

    Function PostParm(<System.Web.Http.FromBody> ld As Cyvinex.ModelClass.RequesutData) As Cyvinex.ModelClass.ReturnData
        Dim returnValue As New Cyvinex.ModelClass.ReturnData
        Dim g As New GlobalRegistry(, True, True)
        returnValue.Kanjya = g.GetKanjya(ld.PatientNo, True)
        Return returnValue
    End Function
End Class
