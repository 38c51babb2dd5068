Imports System.Collections.Generic
Imports System.Web.Http

Public Class ValuesController
    Inherits ApiController

    ' GET api/values
    Function GetValues() As IEnumerable(Of String)
        ' Returns a fixed two-element array, which Web API serializes through content negotiation.
        Return New String() {"value1", "value2"}
    End Function

    ' GET api/values/5
    Function GetValue(ByVal id As Integer) As String
        ' The id from the route is bound but not used, so every id returns the same string.
        Return "value"
    End Function

    ' POST api/values
    Sub PostValue(<FromBody()> ByVal value As String)

    End Sub

    ' PUT api/values/5
    Sub PutValue(ByVal id As Integer, <FromBody()> ByVal value As String)

    End Sub

    ' DELETE api/values/5
    Sub DeleteValue(ByVal id As Integer)

    End Sub
End Class
