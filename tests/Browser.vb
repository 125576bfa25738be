' A browser of its own (cookie jar, so its own session) on the started site, and the site's database
' file, both from the settings that test.sh passes (SITE_URL, DBDEMO_DATA).
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

Public Class Browser
    Private ReadOnly Client As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False, .CookieContainer = New CookieContainer()}) With {
        .BaseAddress = New Uri(Environment.GetEnvironmentVariable("SITE_URL"))}

    Public Function Fetch(path As String) As HttpResponseMessage
        Return Client.GetAsync(path).Result
    End Function

    Public Function GetPage(path As String) As String
        Dim response = Fetch(path)
        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        Return response.Content.ReadAsStringAsync().Result
    End Function

    Public Function Post(path As String, fields As IEnumerable(Of KeyValuePair(Of String, String))) As HttpResponseMessage
        Return Client.PostAsync(path, New FormUrlEncodedContent(fields)).Result
    End Function

    ' Posts a page back as its form would: its hidden state, the fields, and a file when one is given
    ' (an empty one as a form with no file chosen sends it)
    Public Function PostBack(path As String, page As String, fields As String(,), Optional file As Byte() = Nothing) As HttpResponseMessage
        Dim all As New List(Of KeyValuePair(Of String, String))
        For Each hidden As Match In Regex.Matches(page, "name=""(__\w+)"" id=""\w+"" value=""([^""]*)""")
            all.Add(New KeyValuePair(Of String, String)(hidden.Groups(1).Value, hidden.Groups(2).Value))
        Next
        For i = 0 To fields.GetLength(0) - 1
            all.Add(New KeyValuePair(Of String, String)(fields(i, 0), fields(i, 1)))
        Next
        If file Is Nothing Then Return Post(path, all)
        Dim form As New MultipartFormDataContent()
        For Each field In all
            form.Add(New StringContent(field.Value), field.Key)
        Next
        Dim part As New ByteArrayContent(file)
        part.Headers.Add("Content-Disposition", "form-data; name=""MarkFile""; filename=""" & If(file.Length = 0, "", "mark.gif") & """")
        form.Add(part)
        Return Client.PostAsync(path, form).Result
    End Function

    Public Shared Function Location(response As HttpResponseMessage) As String
        Assert.Equal(HttpStatusCode.Found, response.StatusCode)
        Return response.Headers.Location.ToString()
    End Function

    ' Runs SQL on the site's database file and gives the first value, as text
    Public Shared Function Sql(text As String, ParamArray values As Object()) As String
        Using db As New SqliteConnection("Data Source=" & Environment.GetEnvironmentVariable("DBDEMO_DATA")), cmd = db.CreateCommand()
            db.Open()
            cmd.CommandText = text
            For i = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Return Convert.ToString(cmd.ExecuteScalar())
        End Using
    End Function

    Public Shared Function Unique(prefix As String) As String
        Return prefix & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function
End Class
