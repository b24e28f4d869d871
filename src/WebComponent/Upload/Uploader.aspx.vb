Imports System.IO
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI

Namespace EnsinoBasico
    ''' <summary>
    ''' Code-behind of the upload page: keeps each confirmed file in App_Data/Uploads.
    ''' </summary>
    Public Class Uploader
        Inherits System.Web.UI.Page

        Protected form1 As HtmlForm
        Protected RadScriptManager2 As RadScriptManager
        Protected RadSkinManager1 As RadSkinManager
        Protected DemoContainer1 As HtmlGenericControl
        Protected AsyncUpload1 As RadAsyncUpload
        Protected RadButton1 As Button
        Protected CodeBlock1 As RadCodeBlock

        Protected Sub FileUploaded(ByVal sender As Object, ByVal e As FileUploadedEventArgs)
            Dim folder As String = Server.MapPath("~/App_Data/Uploads")
            Directory.CreateDirectory(folder)
            ' Only the file's own name is kept; a client path could point outside the folder.
            e.File.SaveAs(Path.Combine(folder, Path.GetFileName(e.File.FileName)))
        End Sub

    End Class
End Namespace
