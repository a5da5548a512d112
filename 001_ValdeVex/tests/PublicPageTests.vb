Imports System.Net
Imports System.Net.Sockets
Imports System.Threading.Tasks

<Collection("site")>
Public Class PublicPageTests
    Private ReadOnly site As SiteFixture
    Private ReadOnly today As String = Date.Today.ToString("yyyy-MM-dd")

    Public Sub New(ByVal site As SiteFixture)
        Me.site = site
        site.ResetData()
        ' Zone 1 holds item 1 (ends today), item 3 (ended) and item 4 (starts today); item 2 is in
        ' zone 2. So the running items of zone 1 are 1 and 4.
        site.WriteNews("1|Zone1 first|2025-01-01|" & today & "|1", "2|Zone2 item|2025-01-01|2030-01-01|2", "3|Zone1 over|2025-01-01|2025-02-01|1", "4|Zone1 second|" & today & "|2030-01-01|1")
    End Sub

    ''' <summary>Changes zone 1's saved settings: each pair is an element name and its new value.</summary>
    Private Sub SetZone1(ParamArray ByVal pairs As String())
        Dim xml = File.ReadAllText(site.DataPath("settings.xml"))
        For i = 0 To pairs.Length - 1 Step 2
            ' Sets the text of every element with that name; the pair width, 321 turns
            ' "<width>200<" into "<width>321<". The value goes in raw, unescaped.
            xml = Regex.Replace(xml, "<" & pairs(i) & ">[^<]*<", "<" & pairs(i) & ">" & pairs(i + 1) & "<")
        Next
        File.WriteAllText(site.DataPath("settings.xml"), xml)
    End Sub

    Private Shared Function Titles(ByVal html As String) As String()
        ' The public list marks each title with a newstitle div.
        Return Regex.Matches(html, "<div class=""newstitle"">([^<]*)<").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    <Fact>
    Public Sub ListShowsTheZonesRunningItemsAsItsSettingsSay()
        ' With itemnumber at 1, only the first running item shows; the asserts fix what these
        ' values give: the colour, the width, no dates and no summary.
        SetZone1("show-date", "1", "summary", "1", "width", "321", "bgcolor", "Silver", "itemnumber", "1")
        Dim b As New Browser(site.BaseUrl)
        b.Get("shownews.aspx?zone=1")
        Assert.Equal({"Zone1 first"}, Titles(b.Html))
        Assert.Contains("background-color:Silver;", b.Html)
        Assert.Contains("width:321px;", b.Html)
        Assert.DoesNotContain("2025-01-01", b.Html)
        Assert.DoesNotContain("Zone1 first sum", b.Html)
        ' The & in the link is written as &amp; inside the HTML attribute.
        Assert.Contains("showdetails.aspx?id=1&amp;zone=1", b.Html)
    End Sub

    <Fact>
    Public Sub ZoneWithoutSettingsUsesTheDefaults()
        ' With no settings for zone 2, the asserts show the defaults: width 200 and the summary
        ' shown.
        Dim html = New Browser(site.BaseUrl).Get("shownews.aspx?zone=2")
        Assert.Equal({"Zone2 item"}, Titles(html))
        Assert.Contains("width:200px;", html)
        Assert.Contains("Zone2 item sum", html)
        Assert.DoesNotContain("2025-01-01", html)
        ' With no zone given, the page lists zone 1's running items.
        Assert.Equal({"Zone1 first", "Zone1 second"}, Titles(New Browser(site.BaseUrl).Get("shownews.aspx")))
    End Sub

    <Fact>
    Public Sub TickerTurnsTheSameItems()
        SetZone1("use-ticker", "0", "mode", "Scroll")
        ' With a desktop user agent the page renders the ticker; both running items of zone 1 are
        ' written as hidden divs.
        Dim html = New Browser(site.BaseUrl, "Mozilla/5.0 (X11; Linux x86_64) Chrome/120.0 Safari/537.36").Get("shownews.aspx?zone=1")
        Assert.Contains(";Fade:False;Scroll:True;", html)
        Assert.Equal(2, Regex.Matches(html, "VISIBILITY:hidden;"">[^<]*<br>Zone1 (first|second)").Count)

        ' With a text browser's user agent the page shows one item at a time, with a Next->
        ' postback link to the next one.
        Dim b As New Browser(site.BaseUrl, "Lynx/2.8")
        Assert.Contains("Zone1 first<br>Zone1 first sum", b.Get("shownews.aspx?zone=1"))
        Assert.Contains("Zone1 second<br>", b.Click("Next->", 0))
        ' This link is not HTML-encoded, unlike the list's.
        Assert.Contains("showdetails.aspx?id=4&zone=1", b.Html)
    End Sub

    <Fact>
    Public Sub EmbeddedControlShowsItsZone()
        ' A page that places the list control with zone 2; the control renders an iframe, and the
        ' test loads the iframe's src to check what it shows.
        File.WriteAllText(Path.Combine(site.SiteDir, "embed.aspx"), "<%@ Page %>" & vbLf & "<%@ Register TagPrefix='EZNews' TagName='News' Src='shownews.ascx' %>" & vbLf & "<html><body><EZNews:News zone='2' runat='server'/></body></html>")
        Dim b As New Browser(site.BaseUrl)
        b.Login("admin", "admin")
        Dim src = Regex.Match(b.Get("embed.aspx"), "<iframe src=""([^""]+)""").Groups(1).Value
        Assert.Equal({"Zone2 item"}, Titles(b.Get(src)))
    End Sub

    <Fact>
    Public Sub DetailsFollowTheZoneAndMailTheItem()
        ' The d-prefixed settings are the ones the details page reads.
        SetZone1("dbgcolor", "#ABCDEF", "dfont", "Verdana", "dshow-date", "1")
        Dim b As New Browser(site.BaseUrl)
        b.Get("showdetails.aspx?id=4&zone=1")
        Assert.Contains("bgcolor=""#ABCDEF""", b.Html)
        Assert.Matches("<span id=""newstitle"" style=""[^""]*font-family:Verdana;[^""]*"">Zone1 second</span>", b.Html)
        Assert.DoesNotContain(today, b.Html)

        ' A bare SMTP listener on loopback port 25, started before any post so that a connection
        ' the site opens is queued, not refused.
        Dim smtp As New TcpListener(IPAddress.Loopback, 25)
        smtp.Start()
        Try
            ' An image input posts its click coordinates as name.x and name.y; Fields leaves image
            ' inputs out, so they are added here.
            b.Post("ImageButton2.x", "1", "ImageButton2.y", "1")
            b.Post("TextBox1", "", "TextBox2", "me@example.org", "Button1", "Send")
            ' An empty recipient must not open a connection to the listener.
            Assert.False(smtp.Pending())
            ' The accept runs on its own task, because Post blocks until the site answers, and the
            ' site talks SMTP while building that answer.
            Dim received = Task.Run(Function() Receive(smtp.AcceptTcpClient()))
            b.Post("TextBox1", "friend@example.org", "Button1", "Send")
            Assert.Matches("(?s)Subject: me@example.org have sent you.*Zone1 second<br><br>Zone1 second text", received.Result)
        Finally
            ' Stopping in Finally frees port 25 even when an assert fails.
            smtp.Stop()
        End Try
    End Sub

    ''' <summary>Takes one message as an SMTP server does and returns what came after DATA.</summary>
    Private Shared Function Receive(ByVal client As TcpClient) As String
        ' SMTP lines end in CRLF; AutoFlush sends each reply at once, so the site is never left
        ' waiting on a buffered line.
        Using stream = client.GetStream(), reader As New StreamReader(stream), writer As New StreamWriter(stream) With {.AutoFlush = True, .NewLine = vbCrLf}
            ' The server greets first, before the client sends anything.
            writer.WriteLine("220 localhost")
            Dim message As String = ""
            Do
                Dim line = reader.ReadLine()
                If line.StartsWith("DATA") Then
                    writer.WriteLine("354 go on")
                    line = reader.ReadLine()
                    ' The message body ends at a line holding a single dot; the lines are kept,
                    ' joined by LF.
                    Do Until line = "."
                        message &= line & vbLf
                        line = reader.ReadLine()
                    Loop
                ElseIf line.StartsWith("QUIT") Then
                    writer.WriteLine("221 bye")
                    Return message
                End If
                ' Each other command, and the end of the body, gets 250.
                writer.WriteLine("250 ok")
            Loop
        End Using
    End Function
End Class
