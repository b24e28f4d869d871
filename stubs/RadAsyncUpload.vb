' Stand-in for Telerik's asynchronous upload: instead of sending files ahead in chunks, it renders a
' plain file input that posts its files with the form, and hands them over on a postback from one
' of its PostbackTriggers.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Telerik.Web.UI.AsyncUpload

    Public Enum MultipleFileSelection
        Disabled
        Automatic
    End Enum

End Namespace

Namespace Telerik.Web.UI

    Public Class UploadLocalization
        Public Property Cancel As String
        Public Property Remove As String
        Public Property [Select] As String
        Public Property DropZone As String
    End Class

    Public Class FileUploadedEventArgs
        Inherits EventArgs

        Public Sub New(ByVal file As HttpPostedFile)
            Me.File = file
        End Sub

        Public ReadOnly Property File As HttpPostedFile
    End Class

    Public Class RadAsyncUpload
        Inherits WebControl

        Public Event FileUploaded As EventHandler(Of FileUploadedEventArgs)

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Input)
        End Sub

        ''' <summary>
        ''' HideFileInput, RenderMode, ChunkSize, TemporaryFileExpiration and the Localization texts
        ''' are only stored by this stub and change nothing it renders or saves, whereas Telerik's
        ''' control uses them to hide its input, split uploads into chunks, expire temporary files
        ''' and label its buttons.
        ''' </summary>
        Public Property HideFileInput As Boolean
        Public Property RenderMode As RenderMode
        Public Property MultipleFileSelection As AsyncUpload.MultipleFileSelection
        Public Property ChunkSize As Integer
        Public Property TemporaryFileExpiration As TimeSpan
        Public ReadOnly Property Localization As New UploadLocalization()
        Public Property PostbackTriggers As String() = New String() {}
        Public Property OnClientFileUploaded As String

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            ' With an empty PostbackTriggers this stub never raises FileUploaded, whereas
            ' Telerik's control then hands over uploaded files on any postback.
            If Not Page.IsPostBack OrElse Not PostedByTrigger() Then Return
            ' Mono's HttpFileCollection has no GetMultiple, so the files under this input's name
            ' are picked out by walking the collection.
            Dim files As HttpFileCollection = Page.Request.Files
            For i As Integer = 0 To files.Count - 1
                If files.GetKey(i) = UniqueID AndAlso files(i).ContentLength > 0 Then
                    RaiseEvent FileUploaded(Me, New FileUploadedEventArgs(files(i)))
                End If
            Next
        End Sub

        Private Function PostedByTrigger() As Boolean
            For Each trigger As String In PostbackTriggers
                Dim control As Control = NamingContainer.FindControl(trigger)
                If control IsNot Nothing AndAlso Page.Request.Form(control.UniqueID) IsNot Nothing Then Return True
            Next
            Return False
        End Function

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            ' Files travel with the form's own postback.
            Page.Form.Enctype = "multipart/form-data"
        End Sub

        Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
            writer.AddAttribute(HtmlTextWriterAttribute.Type, "file")
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
            If MultipleFileSelection = AsyncUpload.MultipleFileSelection.Automatic Then
                writer.AddAttribute("multiple", "multiple")
            End If
            If Not String.IsNullOrEmpty(OnClientFileUploaded) Then
                writer.AddAttribute(HtmlTextWriterAttribute.Onchange, OnClientFileUploaded & "(this, { files: this.files });")
            End If
            MyBase.AddAttributesToRender(writer)
        End Sub

    End Class

End Namespace
