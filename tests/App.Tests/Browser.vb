Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>
''' A browser's session with a site: it keeps cookies, follows redirects and posts a page's form back
''' as the page's buttons and postback scripts would.
''' </summary>
Public Class Browser

    ''' <summary>
    ''' The cookie container keeps the session and sign-in cookies between requests. The handler's
    ''' default redirect following lets Send land on the final page.
    ''' </summary>
    Private ReadOnly client As HttpClient
    ''' <summary>
    ''' Url, Html and Status describe the last response. Post and PostBack read Url and Html, so
    ''' they must follow a request for the page whose form is posted.
    ''' </summary>
    Public Url As String
    Public Html As String
    Public Status As HttpStatusCode

    Public Sub New(ByVal site As Site)
        client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()})
        client.BaseAddress = New Uri("http://127.0.0.1:" & site.Port & "/")
    End Sub

    ''' <summary>Signs in on the login page, after the session's first request.</summary>
    Public Shared Function SignedIn(ByVal site As Site, ByVal name As String, ByVal password As String) As Browser
        Dim browser As New Browser(site)
        ' The root is fetched first, so the login page is requested within a session that has
        ' already started.
        browser.Get("/")
        browser.Get("/Login.aspx")
        ' These short names reach the Login control's inputs through Post's match on the end of a
        ' field name.
        browser.Post("UserName=" & name, "Password=" & password, "LoginButton=Log In")
        Return browser
    End Function

    Public Function [Get](ByVal address As String) As String
        Return Send(New HttpRequestMessage(HttpMethod.Get, address))
    End Function

    Public Function Bytes(ByVal address As String, ByRef contentType As String) As Byte()
        ' Unlike Get, this does not go through Send, so Url and Html keep the last page and only
        ' Status changes.
        Dim response As HttpResponseMessage = client.GetAsync(address).Result
        Status = response.StatusCode
        contentType = response.Content.Headers.ContentType.MediaType
        Return response.Content.ReadAsByteArrayAsync().Result
    End Function

    ''' <summary>
    ''' Posts the form of the last page with the fields given as "name=value", a name being the end
    ''' of the field's name; a checkbox given an empty value is left unchecked.
    ''' </summary>
    Public Function Post(ByVal ParamArray fields() As String) As String
        Dim form As List(Of KeyValuePair(Of String, String)) = ReadForm()
        For Each field As String In fields
            ' The field is split at the first = only, so "Button_Transfer=>>" gives the name
            ' Button_Transfer and the value >>.
            Dim name As String = field.Substring(0, field.IndexOf("="c))
            Dim value As String = field.Substring(name.Length + 1)
            ' First throws when no input or select has the name, which fails the test. A short
            ' name such as Customer_0 matches a field whose name ends in $Customer_0.
            Dim fullName As String = Names().First(Function(n) n = name OrElse n.EndsWith("$" & name))
            ' Every value of the field is removed first, including all chosen options of a
            ' multi-select, so the given value replaces what the page held. A name given twice
            ' keeps only its last value.
            form.RemoveAll(Function(f) f.Key = fullName)
            If value <> "" OrElse Not Regex.IsMatch(Html, "type=""checkbox"" name=""" & Regex.Escape(fullName) & """") Then
                form.Add(New KeyValuePair(Of String, String)(fullName, value))
            End If
        Next
        Dim body As String = String.Join("&", form.Select(Function(f) WebUtility.UrlEncode(f.Key) & "=" & WebUtility.UrlEncode(f.Value)))
        ' The first form's action is decoded from HTML and resolved against the last page's
        ' address, so relative actions work.
        Dim action As String = WebUtility.HtmlDecode(Regex.Match(Html, "<form[^>]*action=""([^""]*)""").Groups(1).Value)
        Dim request As New HttpRequestMessage(HttpMethod.Post, New Uri(New Uri(Url), action))
        request.Content = New StringContent(body, Text.Encoding.UTF8, "application/x-www-form-urlencoded")
        Return Send(request)
    End Function

    ''' <summary>Posts back as a control with AutoPostBack does when it changes.</summary>
    Public Function PostBack(ByVal control As String, ByVal ParamArray fields() As String) As String
        ' Post finds the hidden __EVENTTARGET field by its exact name, so the page must render
        ' that field.
        Dim target As String = Names().First(Function(n) n.EndsWith("$" & control))
        Return Post(fields.Concat({"__EVENTTARGET=" & target}).ToArray())
    End Function

    ''' <summary>The options of a list box or drop-down list, selected ones marked with a leading *.</summary>
    Public Function Options(ByVal control As String) As String()
        Dim list As String = Regex.Match(Html, "<select[^>]*name=""[^""]*" & Regex.Escape(control) & """.*?</select>", RegexOptions.Singleline).Value
        ' Options are matched only as <option selected="selected" value=...> or <option
        ' value=...>, and their text is HTML-decoded.
        Return Regex.Matches(list, "<option( selected=""selected"")? value=""[^""]*"">([^<]*)</option>").Cast(Of Match)().
            Select(Function(m) If(m.Groups(1).Success, "*", "") & WebUtility.HtmlDecode(m.Groups(2).Value)).ToArray()
    End Function

    Private Function Names() As IEnumerable(Of String)
        Return Regex.Matches(Html, "<(?:input|select)[^>]* name=""([^""]*)""").Cast(Of Match)().Select(Function(m) m.Groups(1).Value)
    End Function

    Private Function ReadForm() As List(Of KeyValuePair(Of String, String))
        Dim form As New List(Of KeyValuePair(Of String, String))
        ' Hidden fields such as the view state are posted back. Submit buttons are left out, so
        ' only the button named in the fields raises its click, and a checked checkbox sends on.
        For Each input As Match In Regex.Matches(Html, "<input([^>]*)>")
            Dim attributes As Dictionary(Of String, String) = Regex.Matches(input.Groups(1).Value, "(\w+)=""([^""]*)""").Cast(Of Match)().
                ToDictionary(Function(m) m.Groups(1).Value.ToLower(), Function(m) WebUtility.HtmlDecode(m.Groups(2).Value))
            Dim type As String = If(attributes.ContainsKey("type"), attributes("type"), "text")
            If attributes.ContainsKey("name") AndAlso type <> "submit" AndAlso (type <> "checkbox" OrElse attributes.ContainsKey("checked")) Then
                form.Add(New KeyValuePair(Of String, String)(attributes("name"), If(type = "checkbox", "on", If(attributes.ContainsKey("value"), attributes("value"), ""))))
            End If
        Next
        For Each list As Match In Regex.Matches(Html, "<select[^>]*name=""([^""]*)""([^>]*)>(.*?)</select>", RegexOptions.Singleline)
            Dim chosen As MatchCollection = Regex.Matches(list.Groups(3).Value, "<option selected=""selected"" value=""([^""]*)""")
            ' A single list with nothing selected sends its first option, as a browser would; a
            ' multiple list with nothing selected sends nothing.
            If chosen.Count = 0 AndAlso Not list.Groups(2).Value.Contains("multiple") Then
                chosen = Regex.Matches(list.Groups(3).Value, "<option value=""([^""]*)""")
            End If
            For Each item As Match In chosen
                form.Add(New KeyValuePair(Of String, String)(list.Groups(1).Value, WebUtility.HtmlDecode(item.Groups(1).Value)))
                If Not list.Groups(2).Value.Contains("multiple") Then Exit For
            Next
        Next
        Return form
    End Function

    Private Function Send(ByVal request As HttpRequestMessage) As String
        Dim response As HttpResponseMessage = client.SendAsync(request).Result
        Status = response.StatusCode
        ' RequestMessage holds the last request after any redirects, so Url is the address of the
        ' page finally shown.
        Url = response.RequestMessage.RequestUri.ToString()
        Html = response.Content.ReadAsStringAsync().Result
        Return Html
    End Function

End Class
