Namespace ASP
    ''' <summary>
    ''' The site's application class, registered for /global.asax in the precompiled site.
    ''' </summary>
    Public Class _global_asax
        Inherits System.Web.HttpApplication
    End Class
End Namespace
