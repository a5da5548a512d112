Imports System.Net
Imports System.Net.Http

''' <summary>
''' Speaks HTTP to the site as a browser does: keeps cookies, follows redirects and posts the
''' current page's form with every field it holds, hidden ones included.
''' </summary>
Public Class Browser
    Private ReadOnly client As HttpClient
    Private ReadOnly cookies As New CookieContainer()
    Private ReadOnly baseUrl As String
    Public Html As String
    Public Url As Uri

    Public Sub New(ByVal baseUrl As String, Optional ByVal userAgent As String = "Mozilla/5.0")
        Me.baseUrl = baseUrl
        client = New HttpClient(New HttpClientHandler() With {.CookieContainer = cookies})
        client.DefaultRequestHeaders.UserAgent.ParseAdd(userAgent)
    End Sub

    Public Function [Get](ByVal page As String) As String
        Return Load(client.GetAsync(baseUrl & page).Result)
    End Function

    ''' <summary>Posts the form with the given name/value pairs set over the page's own fields.</summary>
    Public Function Post(ParamArray ByVal pairs As String()) As String
        Dim fields = Me.Fields()
        For i = 0 To pairs.Length - 1 Step 2
            fields(pairs(i)) = pairs(i + 1)
        Next
        Return Load(client.PostAsync(Url, New FormUrlEncodedContent(fields)).Result)
    End Function

    ''' <summary>Clicks the nth postback link (a LinkButton, a grid command) that reads text, with the given fields set.</summary>
    Public Function Click(ByVal text As String, ByVal nth As Integer, ParamArray ByVal pairs As String()) As String
        Dim links = Regex.Matches(Html, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)""[^>]*>" & text & "</a>")
        Return Post({"__EVENTTARGET", links(nth).Groups(1).Value}.Concat(pairs).ToArray())
    End Function

    ''' <summary>Drops the session cookie and keeps the login, as when the session times out first.</summary>
    Public Sub LoseSession()
        cookies.GetCookies(New Uri(baseUrl))("ASP.NET_SessionId").Expired = True
    End Sub

    Public Function Login(ByVal name As String, ByVal password As String) As String
        [Get]("default.aspx")
        Return Post("txtName", name, "txtPassword", password, "Button1", "Log in")
    End Function

    Private Function Load(ByVal response As HttpResponseMessage) As String
        Url = response.RequestMessage.RequestUri
        Html = response.Content.ReadAsStringAsync().Result
        Return Html
    End Function

    Private Shared Function Attr(ByVal tag As String, ByVal name As String) As String
        Dim m = Regex.Match(tag, "\s" & name & "=""([^""]*)""", RegexOptions.IgnoreCase)
        Return If(m.Success, WebUtility.HtmlDecode(m.Groups(1).Value), Nothing)
    End Function

    Public Function Fields() As Dictionary(Of String, String)
        Dim found As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(Html, "<input\b[^>]*>", RegexOptions.IgnoreCase)
            Dim type = If(Attr(m.Value, "type"), "text").ToLower()
            Dim name = Attr(m.Value, "name")
            If name Is Nothing OrElse type = "submit" OrElse type = "image" Then Continue For
            If (type = "checkbox" OrElse type = "radio") AndAlso Attr(m.Value, "checked") Is Nothing Then Continue For
            found(name) = If(Attr(m.Value, "value"), If(type = "checkbox", "on", ""))
        Next
        For Each m As Match In Regex.Matches(Html, "<select\b[^>]*>.*?</select>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim options = Regex.Matches(m.Value, "<option\b[^>]*>", RegexOptions.IgnoreCase).Cast(Of Match)().Select(Function(o) o.Value).ToList()
            Dim chosen = If(options.FirstOrDefault(Function(o) Attr(o, "selected") IsNot Nothing), options.FirstOrDefault())
            If chosen IsNot Nothing Then found(Attr(m.Value, "name")) = Attr(chosen, "value")
        Next
        For Each m As Match In Regex.Matches(Html, "<textarea\b([^>]*)>(.*?)</textarea>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            found(Attr(m.Groups(1).Value, "name")) = WebUtility.HtmlDecode(Regex.Replace(m.Groups(2).Value, "^\r?\n", ""))
        Next
        Return found
    End Function
End Class
