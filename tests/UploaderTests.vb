Imports System.IO
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Text.RegularExpressions
Imports Xunit

Namespace EnsinoBasico.Tests

    ''' <summary>
    ''' The site as the README's start command serves it, on a port of its own, stopped after the tests.
    ''' </summary>
    Public Class Site
        Implements IDisposable

        ''' <summary>
        ''' The port here must match the PORT value the constructor passes to the start command.
        ''' </summary>
        Public Const Url As String = "http://127.0.0.1:18080/WebComponent/Upload/Uploader.aspx"
        ''' <summary>
        ''' From a base directory such as &lt;root&gt;/tests/bin/Debug/&lt;framework&gt;/, four ".."
        ''' steps reach &lt;root&gt;, the folder holding the start script, src and site that the
        ''' tests read from.
        ''' </summary>
        Public ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))
        Public ReadOnly Client As New HttpClient()
        Private ReadOnly host As Process

        Public Sub New()
            ' UseShellExecute must be False for the PORT entry in EnvironmentVariables to reach
            ' the started process.
            Dim start As New ProcessStartInfo("bash", "start") With {.WorkingDirectory = Root, .UseShellExecute = False}
            start.EnvironmentVariables("PORT") = "18080"
            host = Process.Start(start)
            ' The first request waits for the build and for Mono to load the site.
            For attempt As Integer = 1 To 300
                ' Up to 300 tries with 500 ms pauses give the site about two and a half minutes; a
                ' refused connection surfaces through Result as an AggregateException and is
                ' swallowed, and a non-success status simply retries.
                Try
                    If Client.GetAsync(Url).Result.IsSuccessStatusCode Then Return
                Catch ex As AggregateException
                End Try
                Threading.Thread.Sleep(500)
            Next
            ' A constructor that throws leaves no fixture object to dispose, so the host is
            ' stopped here before the timeout is thrown.
            Dispose()
            Throw New TimeoutException("The site did not answer at " & Url)
        End Sub

        ''' <summary>
        ''' Confirms the page as the browser does, with the files chosen.
        ''' </summary>
        Public Function Post(ByVal files As Dictionary(Of String, Byte())) As HttpResponseMessage
            ' The page is fetched fresh for each post so the hidden fields sent back come from a
            ' current render.
            Dim page As String = Client.GetStringAsync(Url).Result
            Dim form As New MultipartFormDataContent()
            ' The pattern only matches hidden inputs whose attributes come in the order type,
            ' name, id, value and whose name and id are word characters.
            For Each field As Match In Regex.Matches(page, "<input type=""hidden"" name=""(\w+)"" id=""\w+"" value=""([^""]*)""")
                form.Add(New StringContent(field.Groups(2).Value), field.Groups(1).Value)
            Next
            For Each file As KeyValuePair(Of String, Byte()) In files
                ' Set by hand, since a browser sends an empty file name when no file was chosen.
                Dim part As New ByteArrayContent(file.Value)
                ' The part name matches the file input's UniqueID, which the upload control
                ' compares with each posted file's key.
                part.Headers.ContentDisposition = New ContentDispositionHeaderValue("form-data") With {.Name = """AsyncUpload1""", .FileName = """" & file.Key & """"}
                form.Add(part)
            Next
            ' The upload control hands files over only when a control named in its
            ' PostbackTriggers appears in the posted form, so this field stands for the clicked
            ' button.
            form.Add(New StringContent("Confirmar"), "RadButton1")
            Return Client.PostAsync(Url, form).Result
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            ' The start command stops both servers on TERM.
            Process.Start("kill", "-TERM " & host.Id).WaitForExit()
            host.WaitForExit()
        End Sub
    End Class

    ''' <summary>
    ''' xUnit builds one Site for all tests in this class and disposes it after they finish.
    ''' </summary>
    Public Class UploaderTests
        Implements IClassFixture(Of Site)

        Private ReadOnly site As Site
        Private ReadOnly uploads As String

        Public Sub New(ByVal site As Site)
            Me.site = site
            ' This is where the page's ~/App_Data/Uploads is expected to land when the site folder
            ' is the application root.
            uploads = Path.Combine(site.Root, "site", "App_Data", "Uploads")
        End Sub

        <Fact>
        Public Sub PageRendersTheUploadFormWithConfirmarDisabled()
            Dim page As String = site.Client.GetStringAsync(Site.Url).Result
            Assert.Contains("</title>" & File.ReadAllText(Path.Combine(site.Root, "src", "Uploader.head.txt")) & "</head>", page)
            Assert.Matches("<form [^>]*enctype=""multipart/form-data""", page)
            ' The attribute order traced here is the one AddAttributesToRender writes: type, name,
            ' multiple, onchange, then the base control's id and style.
            Assert.Matches("<div id=""DemoContainer1"" class=""demo-container size-narrow"">\s*<input type=""file"" name=""AsyncUpload1"" multiple=""multiple"" onchange=""fileSelected\(this, [^""]*\);"" id=""AsyncUpload1"" style=""width:390px;"" />", page)
            ' The button starts disabled; the fileSelected script checked next enables it when a
            ' file is chosen.
            Assert.Contains("<input type=""submit"" name=""RadButton1"" value=""Confirmar"" disabled=""disabled"" id=""RadButton1""", page)
            Assert.Matches("function fileSelected\(sender, args\) {\s*var btn = document.getElementById\(""RadButton1""\);\s*btn.disabled = false;", page)
        End Sub

        <Fact>
        Public Sub ConfirmSavesEachChosenFile()
            ' The larger file goes through nginx's temporary files, as a photo does.
            Dim photo(100000) As Byte
            Call New Random().NextBytes(photo)
            ' GUID names keep these files from colliding with leftovers or with each other.
            Dim files As New Dictionary(Of String, Byte()) From {
                {Guid.NewGuid().ToString() & ".txt", Text.Encoding.UTF8.GetBytes("Sumário da aula 1")},
                {Guid.NewGuid().ToString() & ".jpg", photo}}
            Dim response As HttpResponseMessage = site.Post(files)
            Assert.Equal(200, CInt(response.StatusCode))
            For Each file As KeyValuePair(Of String, Byte()) In files
                Dim saved As String = Path.Combine(uploads, file.Key)
                ' Each saved file must match byte for byte and is deleted so the folder does not
                ' grow across runs.
                Assert.Equal(file.Value, IO.File.ReadAllBytes(saved))
                IO.File.Delete(saved)
            Next
        End Sub

        <Fact>
        Public Sub ConfirmWithoutFilesSavesNothing()
            ' The folder may not exist yet, since the page creates it only when saving a file.
            Dim before As Integer = If(Directory.Exists(uploads), Directory.GetFiles(uploads).Length, 0)
            ' The one part has an empty name and no bytes, as a browser sends with nothing chosen;
            ' the upload control skips it because its ContentLength is 0.
            Dim response As HttpResponseMessage = site.Post(New Dictionary(Of String, Byte()) From {{"", New Byte() {}}})
            Assert.Equal(200, CInt(response.StatusCode))
            Assert.Contains("id=""DemoContainer1""", response.Content.ReadAsStringAsync().Result)
            Assert.Equal(before, If(Directory.Exists(uploads), Directory.GetFiles(uploads).Length, 0))
        End Sub

    End Class

End Namespace
