' Builds the server control tree for a file-upload page: a head with a title, then a form holding
' a script manager, a skin manager, a div wrapping an asynchronous upload control, a disabled
' "Confirmar" button, and a code block that emits client script. FrameworkInitialize sets the
' string resource pointer and then calls __BuildControlTree, which calls each control builder in
' document order. Each builder stores its control in an inherited field so that base-class code
' can reach it. The first constructor fills shared fields that every later instance reuses. In the
' browser, a finished upload enables the button, and a click on it is the postback that raises
' FileUploaded on the inherited handler.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports EnsinoBasico
Imports Telerik.Web.UI

Namespace ASP
    Public Class webcomponent_upload_uploader_aspx
        Inherits EnsinoBasico.Uploader
        Implements System.Web.SessionState.IRequiresSessionState

        ''' <summary>
        ''' Shared across all instances: the first constructor sets the resource and dependency
        ''' fields, and later constructors skip that work once this flag is True.
        ''' </summary>
        Private Shared __initialized As Boolean
        Private Shared __stringResource As Object
        Private Shared __fileDependencies As Object

        <DebuggerNonUserCode()>
        Public Sub New()
            Me.AppRelativeVirtualPath = "~/WebComponent/Upload/Uploader.aspx"
            ' Only the first instance reads the string resource and wraps the dependency list;
            ' every later page object reuses those shared values.
            If Not __initialized Then
                __stringResource = Me.ReadStringResource()
                __fileDependencies = Me.GetWrappedFileDependencies(New String() {"~/WebComponent/Upload/Uploader.aspx"})
                __initialized = True
            End If
        End Sub

        Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
            Get
                Return CType(Me.Context.Profile, System.Web.Profile.DefaultProfile)
            End Get
        End Property

        ''' <summary>
        ''' Returning False turns off automatic wiring of Page_* methods, so handlers have to be
        ''' attached explicitly, as FileUploaded is in the upload builder.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected ReadOnly Property ApplicationInstance() As _global_asax
            Get
                Return CType(Me.Context.ApplicationInstance, _global_asax)
            End Get
        End Property

        <DebuggerNonUserCode()>
        Private Function __BuildControlTitle() As HtmlTitle
            ' When the runtime has a WebObjectActivator registered, the control comes from it;
            ' otherwise it is constructed directly. Every builder here repeats this choice.
            Dim serviceProvider As IServiceProvider = HttpRuntime.WebObjectActivator
            Dim title As HtmlTitle
            If serviceProvider IsNot Nothing Then
                title = CType(serviceProvider.GetService(GetType(HtmlTitle)), HtmlTitle)
            Else
                title = New HtmlTitle()
            End If
            Return title
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlHead() As HtmlHead
            Dim head As HtmlHead = New HtmlHead("head")
            Dim title As HtmlTitle = __BuildControlTitle()
            Dim parser As IParserAccessor = head
            parser.AddParsedSubObject(title)
            ' Appends a slice of the shared string resource as a literal, so
            ' SetStringResourcePointer in FrameworkInitialize must run before this builder.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(0, 261, True))
            Return head
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlRadScriptManager2() As RadScriptManager
            Dim serviceProvider As IServiceProvider = HttpRuntime.WebObjectActivator
            Dim scriptManager As RadScriptManager
            If serviceProvider IsNot Nothing Then
                scriptManager = CType(serviceProvider.GetService(GetType(RadScriptManager)), RadScriptManager)
            Else
                scriptManager = New RadScriptManager()
            End If
            ' Assigning the inherited field before returning lets the base page refer to the same
            ' instance that ends up in the tree.
            RadScriptManager2 = scriptManager
            scriptManager.ID = "RadScriptManager2"
            Return scriptManager
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlRadSkinManager1() As RadSkinManager
            Dim serviceProvider As IServiceProvider = HttpRuntime.WebObjectActivator
            Dim skinManager As RadSkinManager
            If serviceProvider IsNot Nothing Then
                skinManager = CType(serviceProvider.GetService(GetType(RadSkinManager)), RadSkinManager)
            Else
                skinManager = New RadSkinManager()
            End If
            RadSkinManager1 = skinManager
            skinManager.ID = "RadSkinManager1"
            skinManager.ShowChooser = False
            Return skinManager
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlAsyncUpload1() As RadAsyncUpload
            Dim serviceProvider As IServiceProvider = HttpRuntime.WebObjectActivator
            Dim upload As RadAsyncUpload
            If serviceProvider IsNot Nothing Then
                upload = CType(serviceProvider.GetService(GetType(RadAsyncUpload)), RadAsyncUpload)
            Else
                upload = New RadAsyncUpload()
            End If
            AsyncUpload1 = upload
            ' The theme skin is applied before the explicit property assignments below, so those
            ' values override anything the skin sets.
            upload.ApplyStyleSheetSkin(Me)
            upload.HideFileInput = False
            upload.RenderMode = Telerik.Web.UI.RenderMode.Lightweight
            upload.ID = "AsyncUpload1"
            upload.MultipleFileSelection = Telerik.Web.UI.AsyncUpload.MultipleFileSelection.Automatic
            upload.ChunkSize = 2048576
            ' Uploaded temporary files expire one hour after upload if no postback saves them.
            upload.TemporaryFileExpiration = TimeSpan.Parse("01:00:00")
            upload.Width = New Unit(390.0, UnitType.Pixel)
            upload.Localization.Cancel = "Cancelar"
            upload.Localization.Remove = "Remover"
            upload.Localization.[Select] = "Selecionar"
            upload.Localization.DropZone = "Arrastar ficheiros para aqui"
            ' Only a postback raised by the control with ID "RadButton1" processes the uploaded
            ' files and fires FileUploaded.
            upload.PostbackTriggers = New String() {"RadButton1"}
            ' Names the client function that __RenderCodeBlock1 writes into the page, so the two
            ' strings must stay identical.
            upload.OnClientFileUploaded = "fileSelected"
            ' Removing the handler before adding it keeps FileUploaded attached only once, even if
            ' this builder runs twice on the same instance.
            RemoveHandler upload.FileUploaded, AddressOf Me.FileUploaded
            AddHandler upload.FileUploaded, AddressOf Me.FileUploaded
            Return upload
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlDemoContainer1() As HtmlGenericControl
            Dim container As HtmlGenericControl = New HtmlGenericControl("div")
            DemoContainer1 = container
            CType(container, IAttributeAccessor).SetAttribute("class", "demo-container size-narrow")
            container.ID = "DemoContainer1"
            Dim upload As RadAsyncUpload
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
            upload = __BuildControlAsyncUpload1()
            parser.AddParsedSubObject(upload)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "           " & vbCrLf & "        "))
            Return container
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlRadButton1() As Button
            Dim serviceProvider As IServiceProvider = HttpRuntime.WebObjectActivator
            Dim confirmButton As Button
            If serviceProvider IsNot Nothing Then
                confirmButton = CType(serviceProvider.GetService(GetType(Button)), Button)
            Else
                confirmButton = New Button()
            End If
            RadButton1 = confirmButton
            confirmButton.ApplyStyleSheetSkin(Me)
            confirmButton.ID = "RadButton1"
            confirmButton.Text = "Confirmar"
            ' The button starts disabled, and only the client fileSelected script enables it after
            ' a file upload completes.
            confirmButton.Enabled = False
            CType(confirmButton, IAttributeAccessor).SetAttribute("style", "margin-top:15px;")
            Return confirmButton
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlCodeBlock1() As RadCodeBlock
            Dim serviceProvider As IServiceProvider = HttpRuntime.WebObjectActivator
            Dim codeBlock As RadCodeBlock
            If serviceProvider IsNot Nothing Then
                codeBlock = CType(serviceProvider.GetService(GetType(RadCodeBlock)), RadCodeBlock)
            Else
                codeBlock = New RadCodeBlock()
            End If
            CodeBlock1 = codeBlock
            codeBlock.ID = "CodeBlock1"
            ' The script is written through a render delegate, so it is produced at render time,
            ' when RadButton1 already exists and its ClientID can be resolved.
            codeBlock.SetRenderMethodDelegate(New RenderMethod(AddressOf __RenderCodeBlock1))
            Return codeBlock
        End Function

        Private Sub __RenderCodeBlock1(ByVal __w As HtmlTextWriter, ByVal parameterContainer As Control)
            __w.Write(vbCrLf & "    <script type=""text/javascript"">" & vbCrLf & "     function fileSelected(sender, args) {" & vbCrLf & "            var btn = document.getElementById(""")
            ' ClientID is used instead of the literal ID because naming containers can prefix the
            ' rendered id, and getElementById needs the rendered value.
            __w.Write(RadButton1.ClientID)
            __w.Write(""");" & vbCrLf & "            btn.disabled = false;" & vbCrLf & "        }" & vbCrLf & "    </script>" & vbCrLf & "    ")
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControlform1() As HtmlForm
            Dim serviceProvider As IServiceProvider = HttpRuntime.WebObjectActivator
            Dim form As HtmlForm
            If serviceProvider IsNot Nothing Then
                form = CType(serviceProvider.GetService(GetType(HtmlForm)), HtmlForm)
            Else
                form = New HtmlForm()
            End If
            form1 = form
            form.ID = "form1"
            Dim scriptManager As RadScriptManager
            Dim skinManager As RadSkinManager
            Dim container As HtmlGenericControl
            Dim confirmButton As Button
            Dim codeBlock As RadCodeBlock
            Dim parser As IParserAccessor = form
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    <div>" & vbCrLf & "        "))
            ' Children render in the order they are added, so the script manager sits ahead of the
            ' upload control, followed by the skin manager, the container and the button.
            scriptManager = __BuildControlRadScriptManager2()
            parser.AddParsedSubObject(scriptManager)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            skinManager = __BuildControlRadSkinManager1()
            parser.AddParsedSubObject(skinManager)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "        "))
            container = __BuildControlDemoContainer1()
            parser.AddParsedSubObject(container)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "        "))
            confirmButton = __BuildControlRadButton1()
            parser.AddParsedSubObject(confirmButton)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    </div>" & vbCrLf & vbCrLf & "    "))
            ' The code block is built after the button, so RadButton1 is already assigned when the
            ' render delegate later reads its ClientID.
            codeBlock = __BuildControlCodeBlock1()
            parser.AddParsedSubObject(codeBlock)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "    "))
            Return form
        End Function

        <DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As webcomponent_upload_uploader_aspx)
            ' Culture is initialized before any control is created, so the controls are built
            ' under the request's culture settings.
            Me.InitializeCulture()
            Dim head As HtmlHead
            Dim form As HtmlForm
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">" & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf))
            head = __BuildControlHead()
            parser.AddParsedSubObject(head)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    "))
            form = __BuildControlform1()
            parser.AddParsedSubObject(form)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>"))
        End Sub

        <DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            ' This must precede __BuildControlTree, because the head builder reads a literal from
            ' this resource.
            Me.SetStringResourcePointer(__stringResource, 0)
            __BuildControlTree(Me)
            Me.AddWrappedFileDependencies(__fileDependencies)
            ' Turns on request validation, so form, query string and cookie values are checked
            ' when they are first read.
            Me.Request.ValidateInput()
        End Sub

        <DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            Return -1746181741
        End Function

        <DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As HttpContext)
            MyBase.ProcessRequest(context)
        End Sub

    End Class
End Namespace
