' Stand-in for ASP.NET Web Optimization (System.Web.Optimization: script and style bundles),
' which no registry serves. Part 012 has no scripts or styles to bundle, so the table only holds
' the collection that its BundleConfig.RegisterBundles is handed at start.
Namespace System.Web.Optimization
    Public NotInheritable Class BundleTable
        Public Shared ReadOnly Property Bundles As New BundleCollection
    End Class

    Public Class BundleCollection
    End Class
End Namespace
