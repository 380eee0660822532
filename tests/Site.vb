''' <summary>
''' Starts the site with the README's start command (on port 8090) before the tests and stops it
''' after them; reads and sets what the site keeps in its database, upload and mail folders.
''' </summary>
Public Class SiteFixture
    Implements IDisposable

    Public Const BaseUrl As String = "http://127.0.0.1:8090"
    Public Const UploadFolder As String = "/tmp/obsalia/Uploads/Obsalia/demo/1/"
    Public Const MailFolder As String = "/tmp/obsalia/Mail/new"
    Private Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../.."))
    Private ReadOnly _site As Process

    Public Sub New()
        Dim start As New ProcessStartInfo("bash", Path.Combine(Root, "start.sh"))
        start.Environment("PORT") = "8090"
        _site = Process.Start(start)
        ' The first request compiles the markup, which takes some seconds.
        For i As Integer = 1 To 300
            Try
                If New Browser(False).Open("/Obsalia/User/Step3.aspx").StatusCode = HttpStatusCode.Found Then Return
            Catch ex As AggregateException
            End Try
            Threading.Thread.Sleep(1000)
        Next
        Dispose()
        Throw New TimeoutException("The site did not start.")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _site.Kill(True)
    End Sub

    ''' <summary>
    ''' Runs SQL on the site's database and returns what it prints.
    ''' </summary>
    Public Shared Function Sql(statements As String) As String
        Dim run As New ProcessStartInfo("sqlite3") With {.RedirectStandardOutput = True}
        run.ArgumentList.Add(Path.Combine(Root, "src/App_Data/Obsalia.db"))
        run.ArgumentList.Add(statements)
        Using p As Process = Process.Start(run)
            Sql = p.StandardOutput.ReadToEnd().Trim()
            p.WaitForExit()
        End Using
    End Function

    ''' <summary>
    ''' Runs the action and returns the mails it sent, with quoted-printable soft breaks joined.
    ''' </summary>
    Public Shared Function MailsSentBy(action As Action) As String
        Dim before As New HashSet(Of String)(Directory.GetFiles(MailFolder))
        action()
        Return String.Join(vbLf, Directory.GetFiles(MailFolder).Where(Function(f) Not before.Contains(f)).
            Select(Function(f) File.ReadAllText(f).Replace("=" & vbLf, "").Replace("=3D", "=")))
    End Function
End Class

''' <summary>
''' A visitor of the site: keeps its cookies and posts the last page's form back as a browser does.
''' </summary>
Public Class Browser
    Private ReadOnly _client As New HttpClient(New HttpClientHandler() With {.AllowAutoRedirect = False}) With {.BaseAddress = New Uri(SiteFixture.BaseUrl)}
    Private _url As String
    Public Property Response As HttpResponseMessage
    Public Property Html As String

    Public Sub New(Optional signIn As Boolean = True, Optional userName As String = "demo")
        If signIn Then
            Send(HttpMethod.Post, "/Obsalia/Login.aspx", New FormUrlEncodedContent(New Dictionary(Of String, String) From {{"UserName", userName}, {"Password", "demo"}}))
        End If
    End Sub

    Public ReadOnly Property Location As String
        Get
            Return Response.Headers.Location?.ToString()
        End Get
    End Property

    Public Function Open(url As String) As HttpResponseMessage
        _url = url
        Return Send(HttpMethod.Get, url, Nothing)
    End Function

    Public Function PostBack(ParamArray fields() As String) As HttpResponseMessage
        Return PostBack(Nothing, fields)
    End Function

    ''' <summary>
    ''' Posts the form back with its hidden fields, the given "name=value" fields and a file.
    ''' </summary>
    Public Function PostBack(file As (Field As String, Name As String, Bytes As Byte()), ParamArray fields() As String) As HttpResponseMessage
        Dim values As New Dictionary(Of String, String)
        For Each hidden As Match In Regex.Matches(Html, "<input type=""hidden"" name=""([^""]+)"" id=""[^""]+"" value=""([^""]*)""")
            values(hidden.Groups(1).Value) = WebUtility.HtmlDecode(hidden.Groups(2).Value)
        Next
        For Each field As String In fields
            values(field.Split("="c)(0)) = field.Split("="c)(1)
        Next
        Dim content As New MultipartFormDataContent()
        For Each pair In values
            content.Add(New StringContent(pair.Value), pair.Key)
        Next
        If file.Field IsNot Nothing Then content.Add(New ByteArrayContent(file.Bytes), file.Field, file.Name)
        Return Send(HttpMethod.Post, _url, content)
    End Function

    Private Function Send(method As HttpMethod, url As String, content As HttpContent) As HttpResponseMessage
        Response = _client.SendAsync(New HttpRequestMessage(method, url) With {.Content = content}).Result
        Html = Response.Content.ReadAsStringAsync().Result
        Return Response
    End Function

    Public Function IsChecked(id As String) As Boolean
        Return Regex.IsMatch(Html, "id=""" & id & """[^>]*checked=""checked""")
    End Function

    Public Function Shows(id As String) As Boolean
        Return Html.Contains("id=""" & id & """")
    End Function

    ''' <summary>
    ''' The title of the popup the page shows, or Nothing.
    ''' </summary>
    Public ReadOnly Property Popup As String
        Get
            Dim title As Match = Regex.Match(Html, "<h3>(.*?)</h3>")
            Return If(title.Success, title.Groups(1).Value, Nothing)
        End Get
    End Property
End Class
