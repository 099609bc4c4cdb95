Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>
''' Browser-like client of the running site (http://127.0.0.1:8080/ unless SITE_URL says otherwise): keeps
''' the cookies, follows redirects, and posts a page's form back as a browser would, with the page's own
''' fields (hidden, text, checked boxes, selected options) and the ones a test sets.
''' </summary>
Public Class SiteClient
    ''' <summary>
    ''' SITE_URL wins when it is set. Base has no trailing slash; Absolute adds it.
    ''' </summary>
    Public Shared ReadOnly Base As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080")
    ''' <summary>
    ''' Each instance has its own cookie container, so each SiteClient is a separate session.
    ''' </summary>
    Private ReadOnly http As HttpClient
    ''' <summary>
    ''' Html and Url describe the last response; Post reads both to build the postback of that page.
    ''' </summary>
    Public Property Html As String = ""
    Public Property Url As String = ""
    Public Property Status As HttpStatusCode

    ''' <summary>A user agent given (a browser's) makes the site send its client script.</summary>
    Public Sub New(Optional userAgent As String = Nothing)
        http = New HttpClient(New HttpClientHandler() With {.CookieContainer = New CookieContainer(), .AllowAutoRedirect = True})
        ' Allows slow first requests while the site starts.
        http.Timeout = TimeSpan.FromSeconds(120)
        If userAgent IsNot Nothing Then http.DefaultRequestHeaders.UserAgent.ParseAdd(userAgent)
    End Sub

    Public Shared Function SignedIn(email As String, senha As String) As SiteClient
        Dim c As New SiteClient()
        c.SignIn(email, senha)
        Return c
    End Function

    Public Shared Function Admin() As SiteClient
        Return SignedIn("admin@manutencao.example", "admin123")
    End Function

    Public Function SignIn(email As String, senha As String) As String
        ' Fetches the login page first, so Post has its hidden fields and form action.
        GetPage("/login.aspx")
        Return Post(New Dictionary(Of String, String) From {{"txtUsuario", email}, {"txtSenha", senha}}, button:="btnLogar")
    End Function

    Public Function GetPage(path As String) As String
        Return Send(New HttpRequestMessage(HttpMethod.Get, Absolute(path)))
    End Function

    ''' <summary>Posts the current page's form back: field names may be given in full or by their ending (e.g. "txtNome").</summary>
    Public Function Post(Optional campos As Dictionary(Of String, String) = Nothing, Optional button As String = Nothing,
                         Optional eventTarget As String = Nothing, Optional eventArgument As String = "") As String
        ' Starts from the fields the page would send, then lays the test's values over them.
        Dim form = FormFields()
        If campos IsNot Nothing Then
            For Each kv In campos
                ' Names are resolved only against the fields already in the form. A field missing
                ' there, such as an unticked checkbox, must be given in full, or it is added under
                ' the short name as given.
                form(FieldName(kv.Key, form.Keys)) = kv.Value
            Next
        End If
        If button IsNot Nothing Then
            ' Resolved against every name on the page, because buttons are left out of FormFields.
            Dim nome = FieldName(button, AllNames())
            If Regex.IsMatch(Html, "<input[^>]*type=""image""[^>]*name=""" & Regex.Escape(nome) & """") Then
                ' An image button sends click coordinates as name.x and name.y instead of a value.
                form(nome & ".x") = "1" : form(nome & ".y") = "1"
            Else
                ' A submit button sends its value, its caption.
                form(nome) = AttrOf(nome, "value")
            End If
        End If
        If eventTarget IsNot Nothing Then
            ' The event target is resolved by its ending too, like the fields.
            form("__EVENTTARGET") = FieldName(eventTarget, AllNames())
            form("__EVENTARGUMENT") = eventArgument
        End If
        ' The first form's action, decoded so that &amp; turns back into &.
        Dim action = WebUtility.HtmlDecode(Regex.Match(Html, "<form[^>]*action=""([^""]*)""").Groups(1).Value)
        ' A relative action is resolved against the page's own URL.
        Dim req As New HttpRequestMessage(HttpMethod.Post, New Uri(New Uri(Url), action))
        req.Content = New FormUrlEncodedContent(form)
        Return Send(req)
    End Function

    ''' <summary>The fields a browser would send: hidden/text/password inputs, checked boxes, selected options, text areas.</summary>
    Public Function FormFields() As Dictionary(Of String, String)
        Dim form As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(Html, "<input\b[^>]*>", RegexOptions.IgnoreCase)
            Dim tag = m.Value, tipo = Attr(tag, "type").ToLower(), nome = Attr(tag, "name")
            ' Nameless inputs and buttons are skipped; a browser sends only the button clicked,
            ' which Post adds itself.
            If nome = "" OrElse tipo = "submit" OrElse tipo = "image" OrElse tipo = "button" Then Continue For
            If (tipo = "checkbox" OrElse tipo = "radio") Then
                ' A ticked box without a value sends "on", as browsers do; an unticked one sends
                ' nothing.
                If Regex.IsMatch(tag, "\bchecked\b") Then form(nome) = If(Attr(tag, "value") = "", "on", Attr(tag, "value"))
            Else
                form(nome) = Attr(tag, "value")
            End If
        Next
        For Each m As Match In Regex.Matches(Html, "<textarea\b([^>]*)>(.*?)</textarea>", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            ' Leading line breaks are removed, as browsers drop the newline after the opening tag.
            form(Attr(m.Groups(1).Value, "name")) = WebUtility.HtmlDecode(m.Groups(2).Value).TrimStart(ControlChars.Lf, ControlChars.Cr)
        Next
        For Each m As Match In Regex.Matches(Html, "<select\b([^>]*)>(.*?)</select>", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            ' The first option marked selected wins, so only one value is kept per list, even for
            ' a multiple one.
            Dim sel = Regex.Match(m.Groups(2).Value, "<option[^>]*selected[^>]*>")
            ' With nothing selected the first option is sent, as a browser does for a single list.
            If Not sel.Success Then sel = Regex.Match(m.Groups(2).Value, "<option[^>]*>")
            ' A list with no options sends nothing.
            If sel.Success Then form(Attr(m.Groups(1).Value, "name")) = Attr(sel.Value, "value")
        Next
        Return form
    End Function

    Private Function AllNames() As IEnumerable(Of String)
        Return Regex.Matches(Html, "name=""([^""]+)""").Cast(Of Match).Select(Function(x) WebUtility.HtmlDecode(x.Groups(1).Value)).ToList()
    End Function

    Private Shared Function FieldName(nome As String, nomes As IEnumerable(Of String)) As String
        ' An exact name wins. Otherwise the first name ending in "$" plus the given text is used,
        ' e.g. "txtNome" finds "ctl00$ContentPlaceHolder1$txtNome". With no match the name is
        ' returned as given.
        If nomes.Contains(nome) Then Return nome
        Dim fim = nomes.FirstOrDefault(Function(n) n.EndsWith("$" & nome))
        Return If(fim, nome)
    End Function

    Private Function AttrOf(nome As String, atributo As String) As String
        Dim tag = Regex.Match(Html, "<input[^>]*name=""" & Regex.Escape(nome) & """[^>]*>").Value
        Return Attr(tag, atributo)
    End Function

    Private Shared Function Attr(tag As String, nome As String) As String
        ' Gives an empty string when the attribute is missing, since the failed match's group is
        ' empty.
        Return WebUtility.HtmlDecode(Regex.Match(tag, "\b" & nome & "=""([^""]*)""", RegexOptions.IgnoreCase).Groups(1).Value)
    End Function

    Private Shared Function Absolute(path As String) As Uri
        Return New Uri(Base & If(path.StartsWith("/"), path, "/" & path))
    End Function

    Private Function Send(req As HttpRequestMessage) As String
        ' Blocks on the async calls; the tests run synchronously.
        Using resp = http.SendAsync(req).Result
            Status = resp.StatusCode
            ' The response's request message holds the final address after automatic redirects.
            Url = resp.RequestMessage.RequestUri.ToString()
            Html = resp.Content.ReadAsStringAsync().Result
        End Using
        ' Pages that redirect by script (location.href='...') are followed as a browser would.
        Dim js = Regex.Match(Html, "^\s*<script>location\.href='([^']*)';</script>")
        ' Follows the script redirect recursively, resolving a relative target against the current
        ' URL.
        If js.Success Then Return Send(New HttpRequestMessage(HttpMethod.Get, New Uri(New Uri(Url), js.Groups(1).Value)))
        Return Html
    End Function
End Class
