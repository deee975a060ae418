''' <summary>
''' A signed-in browser for the page: keeps the cookie, follows redirects, and posts the form back
''' with its hidden fields and the values of its inputs and lists, as a browser does.
''' </summary>
Public Class PageClient
    Public Shared ReadOnly Site As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080")
    Public Const PageQuery As String = "LangID=2&StaffID=1&StaffRoleID=1&DocumentTypeID=46&RequestDocumentTypeID=17&InvenID=1"
    Private ReadOnly client As HttpClient
    Public Html As String = ""
    Public Url As Uri

    Public Sub New(Optional ByVal signIn As Boolean = True)
        client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()})
        client.DefaultRequestHeaders.UserAgent.ParseAdd("Mozilla/5.0 (X11; Linux x86_64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/156.0 Safari/537.36")
        If signIn Then Send(HttpMethod.Post, Site & "/logout.aspx", New Dictionary(Of String, String) From {{"UserName", "somchai"}})
    End Sub

    ''' <summary>Opens the page with the menu's query string and any further parameters.</summary>
    Public Function Open(Optional ByVal extra As String = "", Optional ByVal query As String = PageQuery) As PageClient
        Return Send(HttpMethod.Get, Site & "/Inventory/TransferWithCostDocument.aspx?" & query & extra, Nothing)
    End Function

    ''' <summary>Posts the form back as a click on, or a change of, the control named target.</summary>
    Public Function PostBack(ByVal target As String, ParamArray ByVal changes() As String) As PageClient
        Dim form As Dictionary(Of String, String) = FormFields()
        For i As Integer = 0 To changes.Length - 1 Step 2
            form(changes(i)) = changes(i + 1)
        Next
        form("__EVENTTARGET") = target
        form("__EVENTARGUMENT") = ""
        Dim action As String = WebUtility.HtmlDecode(Regex.Match(Html, "<form[^>]*action=""([^""]*)""").Groups(1).Value)
        Return Send(HttpMethod.Post, New Uri(Url, action).ToString(), form)
    End Function

    Private Function Send(ByVal method As HttpMethod, ByVal address As String, ByVal form As Dictionary(Of String, String)) As PageClient
        Dim request As New HttpRequestMessage(method, address)
        If form IsNot Nothing Then request.Content = New FormUrlEncodedContent(form)
        Dim response As HttpResponseMessage = client.SendAsync(request).Result
        Html = response.Content.ReadAsStringAsync().Result
        Url = response.RequestMessage.RequestUri
        Assert.True(response.IsSuccessStatusCode, Html)
        Return Me
    End Function

    ''' <summary>The rest of a tag, whose quoted values may hold a "&gt;".</summary>
    Private Const TagRest As String = "(?:""[^""]*""|[^>""])*>"

    Private Shared Function Attr(ByVal tag As String, ByVal name As String) As String
        Dim m As Match = Regex.Match(tag, "\s" & name & "=""([^""]*)""", RegexOptions.IgnoreCase)
        Return If(m.Success, WebUtility.HtmlDecode(m.Groups(1).Value), Nothing)
    End Function

    ''' <summary>What a browser would post: enabled inputs (checked boxes only) and each list's selection.</summary>
    Private Function FormFields() As Dictionary(Of String, String)
        Dim form As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(Html, "<input\b" & TagRest)
            Dim name As String = Attr(m.Value, "name")
            If name Is Nothing OrElse Attr(m.Value, "disabled") IsNot Nothing Then Continue For
            If Attr(m.Value, "type") = "checkbox" AndAlso Attr(m.Value, "checked") Is Nothing Then Continue For
            form(name) = If(Attr(m.Value, "value"), "")
        Next
        For Each name As String In Regex.Matches(Html, "<select\b[^>]*name=""([^""]*)""").Select(Function(s) s.Groups(1).Value)
            form(name) = Selected(name)
        Next
        Return form
    End Function

    Public Function Value(ByVal name As String) As String
        Return Attr(Regex.Match(Html, "<input\b[^>]*name=""" & name & """" & TagRest).Value, "value")
    End Function

    Public Function Options(ByVal name As String) As List(Of String)
        Dim list As String = Regex.Match(Html, "<select\b[^>]*name=""" & name & """.*?</select>", RegexOptions.Singleline).Value
        Return Regex.Matches(list, "<option\b" & TagRest).Select(Function(o) Attr(o.Value, "value")).ToList()
    End Function

    Public Function Selected(ByVal name As String) As String
        Dim list As String = Regex.Match(Html, "<select\b[^>]*name=""" & name & """.*?</select>", RegexOptions.Singleline).Value
        Dim tags As List(Of String) = Regex.Matches(list, "<option\b" & TagRest).Select(Function(o) o.Value).ToList()
        Dim chosen As String = If(tags.FirstOrDefault(Function(t) Attr(t, "selected") IsNot Nothing), tags.FirstOrDefault())
        Return If(chosen Is Nothing, "", Attr(chosen, "value"))
    End Function

    ''' <summary>The text of the element with that id, tags left out.</summary>
    Public Function Text(ByVal id As String) As String
        Dim m As Match = Regex.Match(Html, "<(\w+)[^>]*\sid=""" & id & """[^>]*>(.*?)</\1>", RegexOptions.Singleline)
        Return WebUtility.HtmlDecode(Regex.Replace(m.Groups(2).Value, "<[^>]*>", "")).Trim()
    End Function

    ''' <summary>The opening tag of the element with that id.</summary>
    Public Function Tag(ByVal id As String) As String
        Return Regex.Match(Html, "<\w+[^>]*\sid=""" & id & """[^>]*>").Value
    End Function

    Public Function Shown(ByVal id As String) As Boolean
        Dim t As String = Tag(id)
        Return t <> "" AndAlso Not t.Contains("display:none") AndAlso Not t.Contains("disabled=""disabled""")
    End Function

    ''' <summary>The cell texts of each row that tr1 or tr2 holds (its span ends where the table's next row starts).</summary>
    Public Function Rows(ByVal id As String) As List(Of String())
        Dim block As String = Regex.Match(Html, "<span id=""" & id & """>(.*?)</span>\s*<tr\b", RegexOptions.Singleline).Groups(1).Value
        Return Regex.Matches(block, "<tr[^>]*>(.*?)</tr>", RegexOptions.Singleline).Select(
            Function(r) Regex.Matches(r.Groups(1).Value, "<td[^>]*>(.*?)</td>", RegexOptions.Singleline).Select(
                Function(c) WebUtility.HtmlDecode(Regex.Replace(c.Groups(1).Value, "<[^>]*>", "")).Trim()).ToArray()).ToList()
    End Function

    Public Function Query(ByVal name As String) As String
        Return Web.HttpUtility.ParseQueryString(Url.Query)(name)
    End Function
End Class
