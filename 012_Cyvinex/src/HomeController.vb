Imports System.Web.Mvc

Public Class HomeController
    Inherits System.Web.Mvc.Controller

    Function Index() As ActionResult
        ViewData("Title") = "Home Page"

        ' Renders the view named after this action, with Title set in ViewData above.
        Return View()
    End Function
End Class
