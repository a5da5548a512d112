Imports System.Data

<Collection("site")>
Public Class NewsTests
    Private ReadOnly site As SiteFixture
    ''' <summary>
    ''' Formatted as the dates are stored in news.xml, so the row asserts below can compare strings,
    ''' and an item that starts or ends today counts as running.
    ''' </summary>
    Private ReadOnly today As String = Date.Today.ToString("yyyy-MM-dd")

    Public Sub New(ByVal site As SiteFixture)
        Me.site = site
        site.ResetData()
        ' Zones 1 and 2 exist so the zone ids the tests post are ones the form offers.
        site.WriteZones("1|Start page", "2|Sports")
    End Sub

    Private Function News() As DataTable
        ' Gives Nothing when news.xml holds no newsitem element, which the delete test checks for.
        Return site.Table("news.xml", "newsitem")
    End Function

    Private Function Admin() As Browser
        Dim b As New Browser(site.BaseUrl)
        b.Login("admin", "admin")
        Return b
    End Function

    Private Sub AddNews(ByVal b As Browser, ByVal title As String, ByVal from As String, ByVal todate As String, ByVal zone As String)
        b.Get("news_details.aspx")
        ' Opening news_details.aspx without an id gives a blank form, and posting over all of its
        ' fields saves a new item; FCKeditor1 is the editor's textarea, and from and todate are
        ' the date text boxes.
        b.Post("news_titel", title, "FCKeditor1", "<p>" & title & "</p>", "from", from, "todate", todate, "show_zones", zone, "save", "Save")
    End Sub

    <Fact>
    Public Sub SavingAddsItemsWithTheNextIdAndEditsInPlace()
        ' An empty file, so the first new item must get id 1.
        File.WriteAllText(site.DataPath("news.xml"), "<news />")
        Dim b = Admin()
        AddNews(b, "Running", today, "2030-01-01", "1")
        AddNews(b, "Over", "2025-01-01", "2025-02-01", "2")
        Dim rows = News().Rows
        ' The user column holds the logged-in name, here admin.
        Assert.Equal({"1", "Running", "<p>Running</p>", today, "2030-01-01", "admin", "1"}, {"newsid", "newstitle", "newscontent", "datefrom", "dateto", "user", "zone"}.Select(Function(c) rows(0)(c).ToString()))
        Assert.Equal({"2", "Over", "2025-01-01", "2"}, {"newsid", "newstitle", "datefrom", "zone"}.Select(Function(c) rows(1)(c).ToString()))

        b.Get("news_details.aspx?id=1")
        b.Post("news_titel", "Renamed", "save", "Save")
        Assert.Equal({"1:Renamed", "2:Over"}, News().Rows.Cast(Of DataRow).Select(Function(r) r("newsid") & ":" & r("newstitle")))

        ' An empty title is not saved, so the count stays at 2.
        AddNews(b, "", today, today, "1")
        Assert.Equal(2, News().Rows.Count)

        b.Get("news_details.aspx?id=1")
        ' Only the session cookie goes; the login cookie stays, so the save is answered with
        ' timeout.aspx and the stored title stays Renamed.
        b.LoseSession()
        b.Post("news_titel", "Late", "save", "Save")
        Assert.EndsWith("/timeout.aspx", b.Url.AbsolutePath)
        Assert.Equal("Renamed", News().Rows(0)("newstitle"))
    End Sub

    <Fact>
    Public Sub NewIdIsTheHighestPlusOne()
        ' Ids 7 and 3, out of order: the highest plus one is 8, while the count plus one would be
        ' 3 and the last plus one 4.
        site.WriteNews("7|a|2025-01-01|2025-01-01|1", "3|b|2025-01-01|2025-01-01|1")
        AddNews(Admin(), "Next", today, today, "1")
        Assert.Equal("8", News().Rows(2)("newsid").ToString())
    End Sub

    <Fact>
    Public Sub ListShowsStatusFiltersAndSorts()
        Dim b = Admin()
        AddNews(b, "Over", "2025-01-01", "2025-02-01", "2")
        AddNews(b, "Coming", "2029-01-01", "2029-02-01", "1")
        b.Get("news_frame.aspx")
        ' Welcome comes from the shipped news.xml. Zip pairs each title with the status image in
        ' page order, so each item's image name (old, active, comming) is checked against its
        ' dates.
        Assert.Equal({"Over:old", "Welcome:active", "Coming:comming"}, Titles(b).Zip(Regex.Matches(b.Html, "images/(\w+)\.gif").Cast(Of Match), Function(t, m) t & ":" & m.Groups(1).Value))

        ' Click posts the Title header's postback; the first click sorts ascending and the second
        ' descending.
        b.Click("Title", 0)
        Assert.Equal({"Coming", "Over", "Welcome"}, Titles(b))
        b.Click("Title", 0)
        Assert.Equal({"Welcome", "Over", "Coming"}, Titles(b))

        For Each pair In {"Active:Welcome", "Old:Over", "Coming:Coming"}
            ' Setting __EVENTTARGET to the list's own name posts the list's change as its
            ' autopostback would.
            b.Post("__EVENTTARGET", "show_only", "show_only", pair.Split(":"c)(0))
            Assert.Equal({pair.Split(":"c)(1)}, Titles(b))
        Next
        ' The status filter goes back to All first, so only the zone filter is in play.
        b.Post("__EVENTTARGET", "show_only", "show_only", "All")
        b.Post("__EVENTTARGET", "show_zones", "show_zones", "2")
        Assert.Equal({"Over"}, Titles(b))
    End Sub

    <Fact>
    Public Sub ModeratorListsOnlyHisOwnItems()
        ' A name with an apostrophe, so saving and listing by user name must cope with a quote.
        File.WriteAllText(site.DataPath("users.xml"), File.ReadAllText(site.DataPath("users.xml")).Replace("</users>", "<user><name>o'mod</name><password>pw</password><type>Moderator</type></user></users>"))
        Dim b As New Browser(site.BaseUrl)
        b.Login("o'mod", "pw")
        AddNews(b, "Mine", today, today, "1")
        b.Get("news_frame.aspx")
        Assert.Equal({"Mine"}, Titles(b))
    End Sub

    <Fact>
    Public Sub DeletePageShowsTheTitleAndCancelKeepsTheItem()
        Dim b = Admin()
        b.Get("news_details.aspx?id=1")
        b.Post("btndelete", "Delete")
        ' Tags are stripped so the title can be found between its quotes in the page text.
        Assert.Contains("""Welcome""", Regex.Replace(b.Html, "<[^>]+>", ""))
        b.Post("btnCancel", "Cancel")
        Assert.EndsWith("/news_frame.aspx", b.Url.AbsolutePath)
        Assert.Equal(1, News().Rows.Count)

        b.Get("news_delete.aspx?id=1")
        b.Post("btnDelete", "Delete")
        ' With its only item deleted, news.xml holds no newsitem table, so News() gives Nothing.
        Assert.Null(News())
    End Sub

    Private Shared Function Titles(ByVal b As Browser) As String()
        ' Each title is the text of a link to news_details.aspx.
        Return Regex.Matches(b.Html, "news_details\.aspx\?id=\d+"">([^<]*)<").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToArray()
    End Function
End Class
