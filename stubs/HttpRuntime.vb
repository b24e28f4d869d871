' Stand-in, compiled into App: Mono's System.Web has no HttpRuntime.WebObjectActivator (.NET 4.7.2),
' which the page's builders read. No activator is registered here, so they create controls directly.
Public NotInheritable Class HttpRuntime

    Public Shared Property WebObjectActivator As IServiceProvider

End Class
