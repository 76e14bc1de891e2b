Imports System.Configuration
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Text.RegularExpressions
Imports Npgsql

''' <summary>
''' Lays the tests' own data (seed.sql) into the test database once, before the first test.
''' </summary>
Public Module TestData
    Private ReadOnly Seeded As New Lazy(Of Boolean)(
        Function()
            Using connection As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString)
                connection.Open()
                Using command As New NpgsqlCommand(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "seed.sql")), connection)
                    command.ExecuteNonQuery()
                End Using
            End Using
            Return True
        End Function)

    Public Sub Seed()
        Dim done As Boolean = Seeded.Value
    End Sub
End Module

''' <summary>
''' Uses the test site as a browser does: it keeps the session cookie and posts the page's form
''' back with its hidden fields, as a full or a inPanel (UpdatePanel) postback.
''' </summary>
Public Class Browser
    Public Const Page As String = "/FAInterface/TallyXMLGenerator.aspx"
    Private ReadOnly client As HttpClient
    Private ReadOnly hidden As New Dictionary(Of String, String)
    Public Property Html As String

    Public Sub New()
        TestData.Seed()
        client = New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False, .CookieContainer = New CookieContainer()}) With {
            .BaseAddress = New Uri(ConfigurationManager.AppSettings("Site"))}
    End Sub

    Public Function [Get](ByVal url As String) As HttpResponseMessage
        Dim response As HttpResponseMessage = client.GetAsync(url).Result
        Read(response)
        Return response
    End Function

    Public Function Post(ByVal url As String, ByVal fields As IDictionary(Of String, String), Optional ByVal inPanel As Boolean = False) As HttpResponseMessage
        Dim body As String = String.Join("&", fields.Select(Function(f) f.Key & "=" & WebUtility.UrlEncode(f.Value)))
        Dim request As New HttpRequestMessage(HttpMethod.Post, url) With {.Content = New StringContent(body, Encoding.UTF8, "application/x-www-form-urlencoded")}
        If inPanel Then request.Headers.Add("X-MicrosoftAjax", "Delta=true")
        Dim response As HttpResponseMessage = client.SendAsync(request).Result
        Read(response)
        Return response
    End Function

    ''' <summary>Signs in with the stand-in and opens the page.</summary>
    Public Sub SignIn(ByVal hoCode As String)
        Post("/Login.aspx?ReturnUrl=" & WebUtility.UrlEncode(Page), New Dictionary(Of String, String) From {{"HoCode", hoCode}})
        [Get](Page)
    End Sub

    ''' <summary>
    ''' Posts the page back as the control named by target raises it, with the type and dates in
    ''' the form. The first listed company is chosen.
    ''' </summary>
    Public Function PostBack(ByVal target As String, ByVal type As String, ByVal fromDate As String, ByVal toDate As String, Optional ByVal inPanel As Boolean = False) As HttpResponseMessage
        Dim fields As New Dictionary(Of String, String)(hidden)
        fields("__EVENTTARGET") = target
        fields("__EVENTARGUMENT") = ""
        fields("ddlXMLFileType") = type
        fields("txtFrmDate") = fromDate
        fields("txtToDate") = toDate
        fields("cmbTallyCompany") = Companies().Select(Function(c) c.Key).FirstOrDefault()
        If inPanel Then
            fields("ScriptManager1") = "UpdatePanel1|" & target
            fields("__ASYNCPOST") = "true"
        End If
        Return Post(Page, fields, inPanel)
    End Function

    ''' <summary>The company list of the tool bar as value and text, in its order.</summary>
    Public Function Companies() As List(Of KeyValuePair(Of String, String))
        Return Regex.Matches(Regex.Match(Html, "<select name=""cmbTallyCompany"".*?</select>", RegexOptions.Singleline).Value, "<option[^>]*value=""([^""]*)"">([^<]*)</option>").
            Cast(Of Match)().Select(Function(m) New KeyValuePair(Of String, String)(m.Groups(1).Value, WebUtility.HtmlDecode(m.Groups(2).Value))).ToList()
    End Function

    ''' <summary>The value of each listed row's hidden field of that name (hidNarration, hiduniqueslno, …).</summary>
    Public Function Rows(ByVal field As String) As List(Of String)
        Return Regex.Matches(Html, "name=""[^""]*\$" & field & """[^>]*value=""([^""]*)""").Cast(Of Match)().Select(Function(m) WebUtility.HtmlDecode(m.Groups(1).Value)).ToList()
    End Function

    Public Function InputValue(ByVal id As String) As String
        Return WebUtility.HtmlDecode(Regex.Match(Html, "id=""" & id & """[^>]*value=""([^""]*)""").Groups(1).Value)
    End Function

    ''' <summary>Keeps the answer and the hidden fields that a page or a inPanel postback carries.</summary>
    Private Sub Read(ByVal response As HttpResponseMessage)
        Html = response.Content.ReadAsStringAsync().Result
        For Each field As Match In Regex.Matches(Html, "<input type=""hidden"" name=""(__\w+)"" id=""\w+"" value=""([^""]*)""")
            hidden(field.Groups(1).Value) = WebUtility.HtmlDecode(field.Groups(2).Value)
        Next
        For Each field As Match In Regex.Matches(Html, "\|hiddenField\|(__\w+)\|([^|]*)\|")
            hidden(field.Groups(1).Value) = field.Groups(2).Value
        Next
    End Sub
End Class
