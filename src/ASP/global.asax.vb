Namespace ASP
    ' The site's precompiled application class, loaded through bin/global.asax.compiled.
    Public Class global_asax
        Inherits System.Web.HttpApplication
    End Class
End Namespace
