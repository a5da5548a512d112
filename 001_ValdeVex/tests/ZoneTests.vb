Imports System.Data

<Collection("site")>
Public Class ZoneTests
    Private ReadOnly site As SiteFixture
    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own logged-in browser.
    ''' </summary>
    Private ReadOnly b As Browser

    Public Sub New(ByVal site As SiteFixture)
        Me.site = site
        site.ResetData()
        ' Ids 1 and 5, so the next id is 6 (highest plus one), where the count plus one would be
        ' 3.
        site.WriteZones("1|Alpha", "5|Beta")
        b = New Browser(site.BaseUrl)
        b.Login("admin", "admin")
    End Sub

    Private Function ZoneRows() As String()
        Return site.Table("zones.xml", "zone").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("id")) & ":" & CStr(r("description"))).ToArray()
    End Function

    <Fact>
    Public Sub NewZoneGetsTheNextIdAndRenamingKeepsIt()
        b.Get("zones.aspx")
        b.Post("btnNew", "New zone")
        b.Post("txtDesc", "Able", "btnSave", "Save")
        Assert.Equal({"1:Alpha", "5:Beta", "6:Able"}, ZoneRows())
        ' The page shows the snippet that embeds the new zone.
        Assert.Contains("News zone=&#39;6&#39;", b.Html)

        b.Get("zones.aspx")
        b.Post("__EVENTTARGET", "cmbZones", "cmbZones", "6")
        Assert.Contains("News zone=&#39;6&#39;", b.Html)
        b.Post("txtDesc", "Delta", "btnSave", "Save")
        Assert.Equal({"1:Alpha", "5:Beta", "6:Delta"}, ZoneRows())
        ' An empty description is not saved.
        b.Post("txtDesc", "", "btnSave", "Save")
        Assert.Equal({"1:Alpha", "5:Beta", "6:Delta"}, ZoneRows())

        ' With the rows in reverse order, a save without choosing a zone renames id 1 and keeps
        ' the file's row order, as the assert shows.
        site.WriteZones("5|Beta", "1|Alpha")
        b.Get("zones.aspx")
        b.Post("txtDesc", "Aleph", "btnSave", "Save")
        Assert.Equal({"5:Beta", "1:Aleph"}, ZoneRows())
    End Sub

    <Fact>
    Public Sub SettingsAreSavedPerZoneAndReadBack()
        b.Get("newssettings.aspx")
        ' Choosing Ticker swaps the form's fields: the ticker ones show and the list ones go.
        b.Post("__EVENTTARGET", "show_ticker", "show_ticker", "Ticker")
        Assert.Contains("tickermode", b.Html)
        Assert.DoesNotContain("itemnumber", b.Html)
        Dim values = {"tickermode", "Scroll", "scrollspeed", "300", "scrolldelay", "4000", "show_date", "No", "show_sum", "No",
            "width", "320", "height", "240", "border", "2", "padding", "7", "bgcolor", "#EEEEEE", "bdcolor", "#111111", "font", "Times",
            "font_size", "4", "fgcolor", "#222222", "fontweight$1", "Italic", "dshow_date", "No", "dbgcolor", "#333333", "dfont", "Verdana",
            "dfont_size", "14", "dfgcolor", "#444444", "dfontweight$0", "Bold", "allowemail", "No", "dwinh", "500", "dwinw", "600"}
        b.Post(values.Concat({"save", "Save"}).ToArray())

        b.Get("newssettings.aspx")
        Dim f = b.Fields()
        For i = 0 To values.Length - 1 Step 2
            ' The key goes into both sides, so a failed assert names the field.
            Assert.Equal(values(i) & "=" & values(i + 1), values(i) & "=" & f(values(i)))
        Next
        Assert.Equal("Ticker", f("show_ticker"))
        ' Fields leaves out unchecked checkboxes and radios, so these keys being absent shows that
        ' only the chosen boxes came back checked.
        Assert.False(f.ContainsKey("fontweight$0") OrElse f.ContainsKey("dfontweight$1"))

        b.Post("__EVENTTARGET", "cmbZones", "cmbZones", "5")
        f = b.Fields()
        ' Zone 5 has no saved settings, so the form shows the defaults.
        Assert.Equal({"List", "10", "200", "Yes", "Tahoma"}, {"show_ticker", "itemnumber", "width", "dshow_date", "dfont"}.Select(Function(k) f(k)))
        b.Post("save", "Save")
        ' Saving zone 5 adds its row with the defaults, mode Fade among them, next to zone 1's
        ' row.
        Assert.Equal({"1:320:Scroll", "5:200:Fade"}, site.Table("settings.xml", "zone").Rows.Cast(Of DataRow).Select(Function(r) r("id") & ":" & r("width") & ":" & r("mode")))
    End Sub

    <Fact>
    Public Sub FeedHoldsTheRunningItemsOfTheZone()
        Dim today = Date.Today.ToString("yyyy-MM-dd")
        ' Run1 ends today and Run5 starts today, so both are running; Over has ended and Soon has
        ' not started.
        site.WriteNews("1|Run1|2025-01-01|" & today & "|1", "2|Run5|" & today & "|2030-01-01|5", "3|Over|2025-01-01|2025-02-01|1", "4|Soon|2030-01-01|2030-02-01|5")
        Dim feed = New Browser(site.BaseUrl).Get("rssnews.aspx")
        Assert.Contains("<rss version=""2.0""><channel><title>News</title>", feed)
        Assert.Contains("<description>The latest news</description><copyright>(c) " & Date.Today.Year & ", ValdeVex. All rights reserved.</copyright>", feed)
        Assert.Equal({"Run1", "Run5"}, Regex.Matches(feed, "<item><title>([^<]*)").Cast(Of Match).Select(Function(m) m.Groups(1).Value))
        ' The slash quantifier allows the doubled slash that can appear between host and page.
        Assert.Matches("<link>http://127\.0\.0\.1:\d+/+showdetails\.aspx\?id=1</link>", feed)
        feed = New Browser(site.BaseUrl).Get("rssnews.aspx?zone=5")
        Assert.Equal({"Run5"}, Regex.Matches(feed, "<item><title>([^<]*)").Cast(Of Match).Select(Function(m) m.Groups(1).Value))

        ' b is the admin browser logged in by the constructor.
        b.Get("rssinfo.aspx")
        b.Post("__EVENTTARGET", "cmbZones", "cmbZones", "5")
        Assert.Matches("All zones: http://127\.0\.0\.1:\d+/+rssnews\.aspx <.*Zone Beta: http://127\.0\.0\.1:\d+/+rssnews\.aspx\?zone=5<", b.Html)
    End Sub
End Class
