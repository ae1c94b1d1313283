' Starts the app with ./run.sh once for all tests and talks to it over HTTP as a browser does.
Public Class StartedApp
    Implements IDisposable

    Public Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../.."))
    ''' <summary>
    ''' The script starts when the fixture is constructed, before the constructor body runs, and
    ''' Dispose later uses its process id to stop it.
    ''' </summary>
    Private ReadOnly RunSh As Process = Process.Start("bash", Path.Combine(Root, "run.sh"))

    Public Sub New()
        Using client As New HttpClient()
            ' The site is polled up to 180 times, one second apart, so startup may take about
            ' three minutes; if every attempt fails, the loop ends quietly and the tests fail on
            ' their own requests.
            For attempt = 1 To 180
                Try
                    ' Any HTTP answer, even an error status, counts as ready; only a failed
                    ' request throws, and Wait wraps that in an AggregateException.
                    client.GetAsync(AppTests.Site).Wait()
                    Return
                Catch ex As AggregateException
                    Threading.Thread.Sleep(1000)
                End Try
            Next
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' kill sends its default signal to the bash process running run.sh; the code then waits
        ' for kill to finish and for the script itself to end.
        Process.Start("kill", RunSh.Id.ToString()).WaitForExit()
        RunSh.WaitForExit()
    End Sub
End Class

''' <summary>
''' IClassFixture makes xUnit build one StartedApp for all tests in this class and dispose it after
''' the last; each test gets a fresh AppTests and so its own Browser.
''' </summary>
Public Class AppTests
    Implements IClassFixture(Of StartedApp)

    Public Const Site As String = "http://127.0.0.1:8080/"
    ''' <summary>
    ''' The cookie container keeps cookies across the requests within one test, as a browser would.
    ''' </summary>
    Private ReadOnly Browser As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()}) With {.BaseAddress = New Uri(Site)}

    ' Posts the form of a page's html back to it, with its hidden fields, as the browser does.
    Private Function PostBack(page As String, html As String, form As MultipartFormDataContent) As HttpResponseMessage
        ' Matches inputs whose name starts with two underscores and whose id repeats it, such as
        ' name="__VIEWSTATE" id="__VIEWSTATE" value="abc", which adds the field __VIEWSTATE with
        ' the value abc.
        For Each hidden As Match In Regex.Matches(html, "name=""(__\w+)"" id=""\1"" value=""([^""]*)""")
            form.Add(New StringContent(hidden.Groups(2).Value), hidden.Groups(1).Value)
        Next
        ' HttpClient follows redirects by default, so the response may belong to a page other than
        ' the one posted to.
        Return Browser.PostAsync(page, form).Result
    End Function

    Private Function Upload(html As String, fileName As String, content As Byte()) As HttpResponseMessage
        Dim file As New ByteArrayContent(content)
        ' The name and file name carry their own quotes because ContentDispositionHeaderValue
        ' writes them as given.
        file.Headers.ContentDisposition = New ContentDispositionHeaderValue("form-data") With {.Name = """filUpload""", .FileName = """" & fileName & """"}
        ' Sending the button's name and value lets the server see Upload as the button clicked.
        Dim form As New MultipartFormDataContent From {file, {New StringContent("Upload"), "butUpload"}}
        Return PostBack("WebForm1.aspx", html, form)
    End Function

    Private Function Body(response As HttpResponseMessage) As String
        Return response.Content.ReadAsStringAsync().Result
    End Function

    ' The app's page, and the error pages opened with no error behind them, answer as themselves.
    <Theory>
    <InlineData("WebForm1.aspx", "enctype=""multipart/form-data""")>
    <InlineData("ErrorDisplay.aspx", "<h1>Server error</h1>")>
    <InlineData("PageNotFound.aspx", "<h1>Page not found</h1>")>
    Public Sub ServesAPageOfTheApp(page As String, text As String)
        Dim response = Browser.GetAsync(page).Result
        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        Assert.Contains(text, Body(response))
    End Sub

    <Fact>
    Public Sub UploadSavesTheFileAndListsItsName()
        Dim saved = {Path.Combine(StartedApp.Root, "src", "upload-one.txt"), Path.Combine(StartedApp.Root, "src", "upload-two.txt"), Path.Combine(StartedApp.Root, "src", "upload-three.txt")}
        Try
            ' Each later upload posts back the html of the previous response, so the hidden fields
            ' from the last postback carry forward.
            Dim page = Body(Upload(Browser.GetStringAsync("WebForm1.aspx").Result, "upload-one.txt", Text.Encoding.ASCII.GetBytes("first file")))
            Assert.Equal("first file", File.ReadAllText(saved(0)))
            Assert.Contains("<option selected=""selected"" value=""upload-one.txt"">", page)
            page = Body(Upload(page, "upload-two.txt", Text.Encoding.ASCII.GetBytes("second")))
            Assert.Contains("value=""upload-one.txt""", page)
            Assert.Contains("value=""upload-two.txt""", page)
            ' A name with a folder part is expected to be saved into src and listed under its last
            ' segment only.
            page = Body(Upload(page, "folder/upload-three.txt", Text.Encoding.ASCII.GetBytes("third")))
            Assert.Equal("third", File.ReadAllText(saved(2)))
            Assert.Contains("value=""upload-three.txt""", page)
        Finally
            ' File.Delete does nothing for a missing file, so cleanup also works when the test
            ' failed before all three files were written.
            Array.ForEach(saved, Sub(name) File.Delete(name))
        End Try
    End Sub

    <Fact>
    Public Sub UploadOfNothingSaysTheFileDoesNotExist()
        ' The file part has an empty name and zero bytes.
        Dim response = Upload(Browser.GetStringAsync("WebForm1.aspx").Result, "", {})
        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        Assert.Contains("<p>The file does not exist.</p>", Body(response))
    End Sub

    <Fact>
    Public Sub UploadOfAPageIsRefused()
        Dim saved = Path.Combine(StartedApp.Root, "src", "upload.aspx")
        Try
            ' The refusal message alone is not enough; the next assertion also checks that nothing
            ' was written to src.
            Assert.Contains("Files of this type can't be uploaded.", Body(Upload(Browser.GetStringAsync("WebForm1.aspx").Result, "upload.aspx", Text.Encoding.ASCII.GetBytes("page"))))
            Assert.False(File.Exists(saved))
        Finally
            File.Delete(saved)
        End Try
    End Sub

    <Theory>
    <InlineData("butThrowException", "Throw Exception", "Unable to find the specified file.")>
    <InlineData("butServerError", "Server Error", "'xtName'")>
    Public Sub ErrorEventsShowTheErrorOnce(button As String, label As String, message As String)
        Dim form As New MultipartFormDataContent From {{New StringContent("Ann"), "txtName"}, {New StringContent(label), button}}
        Dim response = PostBack("ErrorEvents.aspx", Browser.GetStringAsync("ErrorEvents.aspx").Result, form)
        ' The final URL must still be ErrorEvents.aspx, so no redirect to another error page took
        ' place.
        Assert.Equal("/ErrorEvents.aspx", response.RequestMessage.RequestUri.AbsolutePath)
        ' The expected message must follow the closing paragraph tag, with only text between them.
        Assert.Matches("The following error occurred:</p>[^<]*" & Regex.Escape(message), Body(response))
        ' A fresh GET must not show the error again, so it is shown just once.
        Assert.DoesNotContain("The following error occurred:", Browser.GetStringAsync("ErrorEvents.aspx").Result)
    End Sub

    <Fact>
    Public Sub MissingPageShowsPageNotFound()
        Dim response = Browser.GetAsync("Missing.aspx").Result
        Assert.Equal(HttpStatusCode.NotFound, response.StatusCode)
        ' The label's text must end with the requested path.
        Assert.Matches("<h1>Page not found</h1>\s*<p><span id=""lblError"">[^<]*/Missing.aspx", Body(response))
    End Sub

    <Fact>
    Public Sub ForbiddenFileShowsErrUnauthorized()
        Dim response = Browser.GetAsync("Web.config").Result
        Assert.Equal(HttpStatusCode.Forbidden, response.StatusCode)
        Assert.Contains("<h1>Not allowed</h1>", Body(response))
    End Sub

    <Fact>
    Public Sub UploadOverTheRequestLimitShowsErrorDisplay()
        ' In VB, New Byte(n) {} has upper bound n, so the array holds 5 * 1024 * 1024 + 1 =
        ' 5,242,881 bytes, one byte over 5 MiB.
        Dim response = Upload(Browser.GetStringAsync("WebForm1.aspx").Result, "too-large.bin", New Byte(5 * 1024 * 1024) {})
        Assert.Equal(HttpStatusCode.InternalServerError, response.StatusCode)
        ' The label inside the error page must hold a non-empty message.
        Assert.Matches("<h1>Server error</h1>\s*<p><span id=""lblError"">[^<]+</span>", Body(response))
    End Sub
End Class
