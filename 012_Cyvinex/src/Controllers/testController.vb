Namespace Controllers
Public Class testController
    Inherits System.Web.Mvc.Controller

    ''' <summary>
    ''' Renders this controller's default view without a model.
    ''' </summary>
    Function Index() As System.Web.Mvc.ActionResult
        Return View()
    End Function
End Class
End Namespace
