Namespace __ASP

    ''' <summary>
    ''' Class used to create strongly typed objects without using reflection. This
    ''' class contains one static method for each page in this application. Each
    ''' method returns a strongly typed class.
    ''' </summary>
    Friend Class FastObjectFactory_app_web_0qsonmwe

        ''' <summary>
        ''' The private constructor prevents instances; only the shared factory methods are used.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Fast creation of Page class
        ''' </summary>
        Public Shared Function Create_ASP_webcomponent_upload_uploader_aspx() As Object
            ' A registered object activator takes over page creation; otherwise the page is
            ' constructed directly.
            Dim requiredService As IServiceProvider = System.Web.HttpRuntime.WebObjectActivator
            If (Not requiredService Is Nothing) Then
                Return requiredService.GetService(GetType(ASP.webcomponent_upload_uploader_aspx))
            Else
                Return New ASP.webcomponent_upload_uploader_aspx()
            End If
        End Function
    End Class
End Namespace
