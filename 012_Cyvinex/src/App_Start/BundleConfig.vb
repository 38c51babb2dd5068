Imports System.Web.Optimization

Public Module BundleConfig
    ' The site serves no scripts or styles of its own, so there is nothing to bundle.
    Public Sub RegisterBundles(ByVal bundles As BundleCollection)
    End Sub
End Module
