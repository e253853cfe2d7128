''' <summary>A browser's part of a WebForms round trip: cookies, the in-app Referer, and posting the form back with its fields and view state.</summary>
Public Class WebSession
    Implements IDisposable

    Private ReadOnly mBase As String
    ''' <summary>
    ''' The cookie container keeps the login cookie across requests. Redirects are followed, so Url
    ''' ends at the final page.
    ''' </summary>
    Private ReadOnly mHandler As New Net.Http.HttpClientHandler With {.CookieContainer = New Net.CookieContainer(), .AllowAutoRedirect = True}
    Private ReadOnly mClient As Net.Http.HttpClient
    ''' <summary>
    ''' Html, Url and Status are replaced by every Send. Post reads its form from Html, so a page
    ''' must be loaded first.
    ''' </summary>
    Public Html As String = String.Empty
    Public Url As Uri
    Public Status As Net.HttpStatusCode

    Public Sub New(ByVal baseUrl As String)
        mBase = baseUrl
        mClient = New Net.Http.HttpClient(mHandler) With {.Timeout = TimeSpan.FromMinutes(3)}
        ' This is a default header, so every request, posts included, carries the same in-app
        ' Login.aspx referrer.
        mClient.DefaultRequestHeaders.Referrer = New Uri(baseUrl & "Login.aspx")
    End Sub

    Public Function [Get](ByVal page As String) As String
        Return Send(New Net.Http.HttpRequestMessage(Net.Http.HttpMethod.Get, mBase & page))
    End Function

    ''' <summary>Posts the current page's form as a browser would, with __EVENTTARGET set and the given fields changed.</summary>
    Public Function Post(ByVal eventTarget As String, Optional ByVal changes As IDictionary(Of String, String) = Nothing) As String
        ' Fields are scraped from the page last received, so hidden inputs such as the view state
        ' go back exactly as the server sent them.
        Dim fields As Dictionary(Of String, String) = FormFields(Html)
        fields("__EVENTTARGET") = eventTarget
        If changes IsNot Nothing Then
            For Each pair In changes
                If pair.Value Is Nothing Then fields.Remove(pair.Key) Else fields(pair.Key) = pair.Value
            Next
        End If
        ' The form's action is HTML-decoded (for example &amp;) and resolved against the current
        ' Url. An empty action resolves to the current page.
        Dim action As String = Net.WebUtility.HtmlDecode(Text.RegularExpressions.Regex.Match(Html, "<form[^>]*action=""([^""]*)""").Groups(1).Value)
        Dim request As New Net.Http.HttpRequestMessage(Net.Http.HttpMethod.Post, New Uri(Url, action))
        request.Content = New Net.Http.FormUrlEncodedContent(fields)
        Return Send(request)
    End Function

    Public Function Cookie(ByVal name As String) As String
        ' Cookies are looked up for the base address. A missing cookie gives Nothing.
        Dim found As Net.Cookie = mHandler.CookieContainer.GetCookies(New Uri(mBase))(name)
        Return If(found Is Nothing, Nothing, found.Value)
    End Function

    Public Sub SetCookie(ByVal name As String, ByVal value As String)
        mHandler.CookieContainer.Add(New Uri(mBase), New Net.Cookie(name, value, "/"))
    End Sub

    Private Function Send(ByVal request As Net.Http.HttpRequestMessage) As String
        ' The send blocks on Result. Calls on one session therefore run strictly one after
        ' another.
        Using response As Net.Http.HttpResponseMessage = mClient.SendAsync(request).Result
            ' The response's request URI is the address after any redirect, for example
            ' Accept.aspx after a Back button.
            Url = response.RequestMessage.RequestUri
            Html = response.Content.ReadAsStringAsync().Result
            Status = response.StatusCode
        End Using
        Return Html
    End Function

    ''' <summary>The fields a browser sends: inputs (checked ones only for check boxes and radios), selects' chosen options, text areas.</summary>
    Public Shared Function FormFields(ByVal html As String) As Dictionary(Of String, String)
        Dim fields As New Dictionary(Of String, String)
        For Each tag As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(html, "<input\b[^>]*>", Text.RegularExpressions.RegexOptions.IgnoreCase)
            Dim name As String = Attribute(tag.Value, "name")
            ' An input with no type attribute counts as text.
            Dim type As String = If(Attribute(tag.Value, "type"), "text").ToLowerInvariant()
            If name Is Nothing OrElse type = "submit" OrElse type = "button" OrElse type = "image" OrElse type = "file" Then Continue For
            ' The plain substring test also matches checked="checked".
            If (type = "checkbox" OrElse type = "radio") AndAlso Not tag.Value.Contains("checked") Then Continue For
            ' A checked box without a value sends "on", as a browser would. Any other input
            ' without a value sends an empty string.
            fields(name) = If(Attribute(tag.Value, "value"), If(type = "checkbox", "on", String.Empty))
        Next
        For Each tag As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(html, "<select\b[^>]*>(.*?)</select>", Text.RegularExpressions.RegexOptions.Singleline Or Text.RegularExpressions.RegexOptions.IgnoreCase)
            Dim options = Text.RegularExpressions.Regex.Matches(tag.Groups(1).Value, "<option\b[^>]*>", Text.RegularExpressions.RegexOptions.IgnoreCase).Cast(Of Text.RegularExpressions.Match)()
            ' A select with no option marked selected falls back to its first option. A select
            ' with no options sends nothing.
            Dim chosen = If(options.FirstOrDefault(Function(o) o.Value.Contains("selected")), options.FirstOrDefault())
            If chosen IsNot Nothing Then fields(Attribute(tag.Value, "name")) = Attribute(chosen.Value, "value")
        Next
        For Each tag As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(html, "<textarea\b[^>]*>(.*?)</textarea>", Text.RegularExpressions.RegexOptions.Singleline Or Text.RegularExpressions.RegexOptions.IgnoreCase)
            fields(Attribute(tag.Value, "name")) = Net.WebUtility.HtmlDecode(tag.Groups(1).Value)
        Next
        Return fields
    End Function

    Private Shared Function Attribute(ByVal tag As String, ByVal name As String) As String
        ' Only double-quoted values are found, case-insensitively. The first match is decoded, and
        ' a missing attribute gives Nothing.
        Dim found = Text.RegularExpressions.Regex.Match(tag, "\b" & name & "=""([^""]*)""", Text.RegularExpressions.RegexOptions.IgnoreCase)
        Return If(found.Success, Net.WebUtility.HtmlDecode(found.Groups(1).Value), Nothing)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' An HttpClient built on a handler disposes that handler by default, so the cookies go
        ' with it.
        mClient.Dispose()
    End Sub
End Class
