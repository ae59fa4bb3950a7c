Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>
''' Drives the served site as a browser does: one cookie jar, the current page's form fields, postbacks.
''' </summary>
Public Class SiteClient

    ''' <summary>
    ''' The root URL of the site under test; SITE_URL overrides it.
    ''' </summary>
    Public Shared ReadOnly BaseUrl As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080/")
    Private ReadOnly _client As HttpClient
    Private _formUrl As Uri
    Public Html As String
    Public Fields As New Dictionary(Of String, String)

    Public Sub New()
        ' One cookie container keeps the session cookie across every request, so a sign-in holds
        ' for later calls. Relative URLs resolve against BaseUrl.
        _client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()}) With {.BaseAddress = New Uri(BaseUrl)}
    End Sub

    ''' <summary>
    ''' Opening url without a session follows the redirect to the sign-in form. Its fields are then
    ''' filled and posted, and the tests expect to end up back on url.
    ''' </summary>
    Public Shared Function SignedIn(Optional ByVal userCode As String = "U1", Optional ByVal url As String = "TestResultSearch.aspx") As SiteClient
        Dim site As New SiteClient()
        site.Open(url)
        site.Fields("txtHoCode") = "H1"
        site.Fields("txtUserCode") = userCode
        site.Fields("txtUserName") = "Tester"
        site.Fields("txtLbCode") = "LAB1"
        site.PostBack("btnSignIn")
        Return site
    End Function

    Public Function Open(ByVal url As String) As Uri
        ' .Result blocks until the response arrives, so each call completes in order.
        Return Load(_client.GetAsync(url).Result)
    End Function

    ''' <summary>Raises the postback event of the control with that unique id, as __doPostBack does;
    ''' partialIn names the UpdatePanel of an UpdatePanel's partial postback.</summary>
    Public Function PostBack(ByVal target As String, Optional ByVal argument As String = "", Optional ByVal partialIn As String = "") As Uri
        ' ASP.NET reads these two fields to decide which control raised the postback.
        Fields("__EVENTTARGET") = target
        Fields("__EVENTARGUMENT") = argument
        Dim request As New HttpRequestMessage(HttpMethod.Post, _formUrl)
        ' The ScriptManager1 field, set to "panel|target", together with __ASYNCPOST and the
        ' header, makes the server send back a pipe-separated delta instead of a whole page. Html
        ' then holds that delta, which has no form to read fields from.
        If (partialIn.Length > 0) Then
            Fields("ScriptManager1") = partialIn & "|" & target
            Fields("__ASYNCPOST") = "true"
            request.Headers.Add("X-MicrosoftAjax", "Delta=true")
        End If
        ' Every current field is posted to the form action of the last page that was loaded.
        request.Content = New FormUrlEncodedContent(Fields)
        Return Load(_client.SendAsync(request).Result)
    End Function

    ''' <summary>The unique id that the postback link with that text raises.</summary>
    Public Function LinkTarget(ByVal text As String) As String
        ' The pattern matches the HTML-encoded __doPostBack('id','arg') href written just before
        ' the link text. It returns an empty string when no link has that text.
        Return Regex.Match(Html, "__doPostBack\(&#39;([^&]+)&#39;,&#39;[^&]*&#39;\)"">" & Regex.Escape(text) & "</a>").Groups(1).Value
    End Function

    ''' <summary>Another page's text, fetched beside this one as a script or a new window does.</summary>
    Public Function Fetch(ByVal url As String, Optional ByVal post As Boolean = False) As String
        ' Html and Fields are left unchanged, so the current page can still post back afterwards.
        ' post sends a POST with no body.
        Return If(post, _client.PostAsync(url, Nothing), _client.GetAsync(url)).Result.Content.ReadAsStringAsync().Result
    End Function

    ''' <summary>Calls a page method as the page's script proxy does; its answer, unwrapped.</summary>
    Public Function CallPageMethod(ByVal url As String, ByVal json As String) As String
        Dim answer As String = _client.PostAsync(url, New StringContent(json, Text.Encoding.UTF8, "application/json")).Result.Content.ReadAsStringAsync().Result
        ' ASP.NET page methods wrap their return value in a "d" property, which is unwrapped here.
        Return Text.Json.JsonDocument.Parse(answer).RootElement.GetProperty("d").ToString()
    End Function

    Private Function Load(ByVal response As HttpResponseMessage) As Uri
        Html = response.Content.ReadAsStringAsync().Result
        Dim form As Match = Regex.Match(Html, "<form[^>]* action=""([^""]*)""")
        ' The form action is HTML-decoded and resolved against the final URI after any redirects.
        _formUrl = New Uri(response.RequestMessage.RequestUri, WebUtility.HtmlDecode(form.Groups(1).Value))
        Fields.Clear()
        For Each input As Match In Regex.Matches(Html, "<input[^>]*>")
            Dim name As String = Attribute(input.Value, "name")
            Dim type As String = Attribute(input.Value, "type")
            ' This mirrors what a browser posts: submit and button inputs are skipped, because
            ' only __EVENTTARGET raises events, and checkboxes are sent only when "checked"
            ' appears somewhere in the tag.
            If (name.Length > 0 AndAlso type <> "submit" AndAlso type <> "button" AndAlso (type <> "checkbox" OrElse input.Value.Contains("checked"))) Then
                Fields(name) = Attribute(input.Value, "value")
            End If
        Next
        For Each sel As Match In Regex.Matches(Html, "<select[^>]*name=""([^""]+)""[^>]*>(.*?)</select>", RegexOptions.Singleline)
            ' The pattern expects selected to come before value in the option tag. When no option
            ' is selected, the first option's value is used, as a browser does.
            Dim chosen As Match = Regex.Match(sel.Groups(2).Value, "<option selected=""selected"" value=""([^""]*)""")
            Fields(sel.Groups(1).Value) = If(chosen.Success, chosen, Regex.Match(sel.Groups(2).Value, "value=""([^""]*)""")).Groups(1).Value
        Next
        Return response.RequestMessage.RequestUri
    End Function

    Private Shared Function Attribute(ByVal tag As String, ByVal name As String) As String
        ' The leading whitespace keeps a search for name from matching inside a longer attribute
        ' name. A missing attribute gives an empty string.
        Return WebUtility.HtmlDecode(Regex.Match(tag, "\s" & name & "=""([^""]*)""").Groups(1).Value)
    End Function

End Class
