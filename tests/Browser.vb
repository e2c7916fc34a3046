Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

' The tests share one site and one database, and some read rows that others add, so they run one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

' Drives the running site over HTTP as a browser does: cookies, redirects, and WebForms postbacks.
Public Class Browser
    ''' <summary>
    ''' The base address is taken from CALRIVEX_URL when that variable is set, and otherwise from
    ''' the local default. The trailing slash matters because relative paths are resolved with Uri,
    ''' and without the slash the last path segment would be replaced rather than extended.
    ''' </summary>
    Public Shared ReadOnly BaseUrl As String = If(Environment.GetEnvironmentVariable("CALRIVEX_URL"), "http://127.0.0.1:8080/")
    ''' <summary>
    ''' There is one client per Browser, so its cookie container carries the session and login
    ''' cookies from call to call. Two Browser objects therefore act as two separate sessions.
    ''' </summary>
    Private ReadOnly client As HttpClient
    ''' <summary>
    ''' Url holds the address of the last response, after any redirects. Get and FormAction resolve
    ''' against it, so a relative path is taken from the page currently shown.
    ''' </summary>
    Public Property Url As String = BaseUrl
    ''' <summary>
    ''' Html holds the last response body. FormValues and FormAction scrape it, so every Post acts
    ''' on the page that the previous call returned.
    ''' </summary>
    Public Property Html As String = ""
    Public Property ContentType As String = ""
    Public Property Bytes As Byte()

    Public Sub New()
        ' Redirects are followed inside the handler, so Send only sees the final page and Url
        ' records where the redirect chain ended.
        client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer(), .AllowAutoRedirect = True}) With {.Timeout = TimeSpan.FromMinutes(5)}
    End Sub

    ''' <summary>
    ''' The login page is fetched first so its hidden state fields are in Html for the postback. The
    ''' button's name and value are then sent so the server raises its click. The page reached after
    ''' login is returned.
    ''' </summary>
    Public Function Login(Optional user As String = "admin", Optional password As String = "admin") As String
        [Get]("Login.aspx")
        Return Post("", "", "txtUserName", user, "txtPassword", password, "btnLogin", "Login")
    End Function

    Public Function [Get](path As String) As String
        Return Send(New HttpRequestMessage(HttpMethod.Get, New Uri(New Uri(Url), path)))
    End Function

    ' Posts back the current page's form: every input as the page holds it, then the given name/value pairs.
    Public Function Post(eventTarget As String, eventArgument As String, ParamArray fields() As String) As String
        ' The fields are name and value pairs taken in turn, such as ("txtName", "werp",
        ' "btnSearch", "Search"). A pair whose value is Nothing removes that name from the post
        ' instead of sending it.
        Dim values = FormValues(eventTarget, eventArgument, fields)
        Return Send(New HttpRequestMessage(HttpMethod.Post, FormAction()) With {.Content = New FormUrlEncodedContent(values)})
    End Function

    ' The same postback as multipart/form-data with one file.
    Public Function PostFile(fileField As String, fileName As String, data As Byte(), ParamArray fields() As String) As String
        ' The event target and argument are empty here, so a button named among the fields is the
        ' only thing that can start a server action.
        Dim content As New MultipartFormDataContent()
        For Each kv In FormValues("", "", fields)
            content.Add(New StringContent(kv.Value), kv.Key)
        Next
        ' The file is added after the text parts, under fileField with fileName as its file name.
        content.Add(New ByteArrayContent(data), fileField, fileName)
        Return Send(New HttpRequestMessage(HttpMethod.Post, FormAction()) With {.Content = content})
    End Function

    Private Function FormAction() As Uri
        ' The first form tag that has an action is used. The action is HTML-decoded because query
        ' strings in attributes carry "&amp;" for "&".
        Dim m = Regex.Match(Html, "<form[^>]*\saction=""([^""]*)""", RegexOptions.IgnoreCase)
        ' When no action is found, the form posts back to the current Url.
        Return New Uri(New Uri(Url), If(m.Success, WebUtility.HtmlDecode(m.Groups(1).Value), Url))
    End Function

    Private Function FormValues(eventTarget As String, eventArgument As String, fields() As String) As List(Of KeyValuePair(Of String, String))
        ' Values are keyed by name, so a later tag with the same name overwrites an earlier one,
        ' and the caller's fields, applied last, override anything scraped.
        Dim values As New Dictionary(Of String, String)
        For Each tag As Match In Regex.Matches(Html, "<input\b[^>]*>", RegexOptions.IgnoreCase)
            Dim a = Attributes(tag.Value)
            If Not a.ContainsKey("name") Then Continue For
            Dim type = If(a.ContainsKey("type"), a("type").ToLower(), "text")
            ' Buttons are left out so that only the button the caller names is posted, as a
            ' browser sends only the clicked one. File inputs have no text value to copy.
            If type = "submit" OrElse type = "button" OrElse type = "image" OrElse type = "file" Then Continue For
            ' Unchecked checkboxes and radios send nothing, as in a browser. A checked checkbox
            ' without a value attribute sends "on".
            If (type = "checkbox" OrElse type = "radio") AndAlso Not a.ContainsKey("checked") Then Continue For
            values(a("name")) = If(a.ContainsKey("value"), a("value"), If(type = "checkbox", "on", ""))
        Next
        For Each tag As Match In Regex.Matches(Html, "<textarea\b([^>]*)>(.*?)</textarea>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim a = Attributes(tag.Groups(1).Value)
            ' The first newline after the opening tag is dropped, as HTML parsing does, and then
            ' entities are decoded.
            If a.ContainsKey("name") Then values(a("name")) = WebUtility.HtmlDecode(Regex.Replace(tag.Groups(2).Value, "^\r?\n", ""))
        Next
        For Each tag As Match In Regex.Matches(Html, "<select\b([^>]*)>(.*?)</select>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim a = Attributes(tag.Groups(1).Value)
            If Not a.ContainsKey("name") Then Continue For
            ' The first option marked selected is chosen, and if none is marked, the first option
            ' is chosen. A select with no options posts nothing.
            Dim chosen As String = Nothing
            For Each opt As Match In Regex.Matches(tag.Groups(2).Value, "<option\b([^>]*)>(.*?)</option>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                Dim o = Attributes(opt.Groups(1).Value)
                ' An option without a value attribute posts its trimmed, decoded text.
                Dim v = If(o.ContainsKey("value"), o("value"), WebUtility.HtmlDecode(opt.Groups(2).Value.Trim()))
                If chosen Is Nothing OrElse o.ContainsKey("selected") Then chosen = v
                If o.ContainsKey("selected") Then Exit For
            Next
            If chosen IsNot Nothing Then values(a("name")) = chosen
        Next
        ' These two fields are always set, and they override the page's hidden fields. A plain
        ' button post therefore sends empty strings, while a grid command such as
        ' "Sort$Course_Name" reaches the named control.
        values("__EVENTTARGET") = eventTarget
        values("__EVENTARGUMENT") = eventArgument
        ' Pairs are read two at a time. With an odd count the last name has no value and is
        ' ignored; for example, three entries loop only once, with i = 0.
        For i = 0 To fields.Length - 2 Step 2
            If fields(i + 1) Is Nothing Then values.Remove(fields(i)) Else values(fields(i)) = fields(i + 1)
        Next
        Return values.ToList()
    End Function

    Private Shared Function Attributes(tag As String) As Dictionary(Of String, String)
        Dim a As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        ' The pattern matches a bare name or a name with a double-quoted, single-quoted or
        ' unquoted value. Only one of the three value groups can be filled, so joining them gives
        ' the value. A bare attribute such as "checked" is stored with "" and still counts as
        ' present.
        For Each m As Match In Regex.Matches(tag, "([\w:$-]+)(?:\s*=\s*(?:""([^""]*)""|'([^']*)'|([^\s>]+)))?")
            ' Input tags arrive whole, so the tag name itself matches the pattern and must be
            ' skipped. Textarea, select and option callers pass only the text after the tag name.
            If m.Groups(1).Value.ToLower() = "input" OrElse m.Groups(1).Value.ToLower() = "option" Then Continue For
            a(m.Groups(1).Value) = WebUtility.HtmlDecode(m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value)
        Next
        Return a
    End Function

    Private Function Send(request As HttpRequestMessage) As String
        Using response = client.Send(request)
            ' RequestMessage on the response carries the final URI after redirects.
            Url = response.RequestMessage.RequestUri.ToString()
            ContentType = If(response.Content.Headers.ContentType?.ToString(), "")
            Bytes = response.Content.ReadAsByteArrayAsync().Result
            ' The body is always decoded as UTF-8, whatever charset the header states. Bytes keeps
            ' the raw body for responses that are not HTML.
            Html = Text.Encoding.UTF8.GetString(Bytes)
        End Using
        Return Html
    End Function
End Class
