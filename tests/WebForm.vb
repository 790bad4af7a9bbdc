Imports System.Net.Http
Imports System.Text.RegularExpressions

' Stands for the browser in the tests: keeps the session cookie and posts a page's form back as a
' browser does (disabled fields left out), with a button pressed or a __doPostBack target.
Public Class WebForm
    ''' <summary>
    ''' VELVAVIO_URL overrides the local default address.
    ''' </summary>
    Shared ReadOnly BaseUrl As String = If(Environment.GetEnvironmentVariable("VELVAVIO_URL"), "http://127.0.0.1:8080/")
    ''' <summary>
    ''' Each WebForm owns its own HttpClient and CookieContainer, so each instance is a separate
    ''' session. Relative paths resolve against BaseAddress.
    ''' </summary>
    ReadOnly client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer}) With {.BaseAddress = New Uri(BaseUrl)}
    Public Html As String
    Public Url As Uri
    Public Status As HttpStatusCode

    Public Shared Function SignedIn(path As String) As WebForm
        Dim f As New WebForm
        ' Sign-in carries ReturnUrl "/" plus path. Posting the name and year then redirects to
        ' that page.
        f.Open("SignIn.ashx?ReturnUrl=" & Uri.EscapeDataString("/" & path)).Post(Nothing, "UserName", "tester", "Year", "113")
        Return f
    End Function

    Public Function Open(path As String) As WebForm
        Return Send(client.GetAsync(path))
    End Function

    ' Posts the form with the button named parButton pressed, and the given name, value pairs.
    Public Function Post(button As String, ParamArray pairs() As String) As WebForm
        ' Fields are scraped from the current Html, so Post must follow an Open, Post or Click.
        Dim fields = FormFields()
        ' FormFields drops submit inputs, so only the named button is sent, with "x" as its value.
        If button IsNot Nothing Then fields(button) = "x"
        For i = 0 To pairs.Length - 1 Step 2
            ' Given pairs override scraped values. An odd count throws on pairs(i + 1).
            fields(pairs(i)) = pairs(i + 1)
        Next
        ' The action comes from the first form tag. An empty action resolves against Url to the
        ' current page.
        Dim action = Regex.Match(Html, "<form[^>]*action=""([^""]*)""").Groups(1).Value
        Return Send(client.PostAsync(New Uri(Url, WebUtility.HtmlDecode(action)), New FormUrlEncodedContent(fields)))
    End Function

    ' Clicks the link whose text starts with parText (a grid's select, sort or page link).
    Public Function Click(text As String, ParamArray pairs() As String) As WebForm
        ' The pattern matches an HTML-encoded __doPostBack('target','argument') directly followed
        ' by the link text. Target and argument are captured up to the next "&".
        Dim link = Regex.Match(Html, "__doPostBack\(&#39;([^&]*)&#39;,&#39;([^&]*)&#39;\)"">" & Regex.Escape(text))
        Assert.True(link.Success, "no link " & text)
        ' The event fields come after the caller's pairs, so they overwrite any pair with the same
        ' name.
        Return Post(Nothing, pairs.Concat({"__EVENTTARGET", link.Groups(1).Value, "__EVENTARGUMENT", link.Groups(2).Value}).ToArray())
    End Function

    Private Function Send(request As Task(Of HttpResponseMessage)) As WebForm
        ' .Result blocks until the response arrives. Every public call is therefore synchronous.
        Dim response = request.Result
        Status = response.StatusCode
        ' After redirects, RequestMessage.RequestUri is the last address requested. It serves as
        ' the base for form actions.
        Url = response.RequestMessage.RequestUri
        Html = response.Content.ReadAsStringAsync().Result
        Return Me
    End Function

    Private Function FormFields() As Dictionary(Of String, String)
        Dim fields As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(Html, "<input([^>]*)>")
            Dim attrs = m.Groups(1).Value
            Dim type = Attr(attrs, "type")
            ' The disabled test is a substring check on the whole tag. Inputs without a name and
            ' submit buttons are skipped.
            If attrs.Contains("disabled") OrElse Attr(attrs, "name") = "" OrElse type = "submit" Then Continue For
            ' Unchecked checkboxes are left out, and checked ones send "on". Other inputs send
            ' their value, or "" if they have none.
            If type <> "checkbox" OrElse attrs.Contains("checked") Then fields(Attr(attrs, "name")) = If(type = "checkbox", "on", Attr(attrs, "value"))
        Next
        For Each m As Match In Regex.Matches(Html, "<select([^>]*)>(.*?)</select>", RegexOptions.Singleline)
            If m.Groups(1).Value.Contains("disabled") Then Continue For
            Dim chosen = Regex.Match(m.Groups(2).Value, "<option selected=""selected"" value=""([^""]*)""")
            ' Without a selected option, the first option is sent, as a browser would.
            If Not chosen.Success Then chosen = Regex.Match(m.Groups(2).Value, "<option value=""([^""]*)""")
            fields(Attr(m.Groups(1).Value, "name")) = WebUtility.HtmlDecode(chosen.Groups(1).Value)
        Next
        Return fields
    End Function

    Private Shared Function Attr(attrs As String, name As String) As String
        ' A failed match yields "", so a missing attribute reads as an empty string.
        Return WebUtility.HtmlDecode(Regex.Match(attrs, "\b" & name & "=""([^""]*)""").Groups(1).Value)
    End Function

    ' The value of the input whose id is parId.
    Public Function Value(id As String) As String
        ' The first input with this id is used. If none matches, Attr searches "" and returns "".
        Return Attr(Regex.Match(Html, "<input[^>]*id=""" & id & """[^>]*>").Value, "value")
    End Function

    ' The grid's data rows (header and pager left out), each as its cells' texts.
    Public Function Rows() As List(Of String())
        ' Skip(1) drops the header row, and rows holding a nested table (the pager) are dropped.
        ' Cell tags are stripped, decoded and trimmed. Rows with one cell or fewer are dropped.
        Return Regex.Matches(Html, "<tr[^>]*>(.*?)</tr>", RegexOptions.Singleline).Skip(1).Where(Function(r) Not r.Value.Contains("<table")).
            Select(Function(r) Regex.Matches(r.Groups(1).Value, "<td[^>]*>(.*?)</td>", RegexOptions.Singleline).
                Select(Function(c) WebUtility.HtmlDecode(Regex.Replace(c.Groups(1).Value, "<[^>]+>", "")).Trim()).ToArray()).
            Where(Function(cells) cells.Length > 1).ToList()
    End Function

    Public Function Column(index As Integer) As String()
        ' A row shorter than index + 1 throws.
        Return Rows().Select(Function(cells) cells(index)).ToArray()
    End Function

    Public Function Alerts() As String
        ' Alerts are joined with "|", or "" when there are none. Regex.Unescape turns backslash
        ' escapes back into characters.
        Return String.Join("|", Regex.Matches(Html, "alert\(""(.*?)""\);").Select(Function(m) Regex.Unescape(m.Groups(1).Value)))
    End Function
End Class
