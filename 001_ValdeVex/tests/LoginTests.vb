''' <summary>
''' Drives the login page through Browser against the shared served copy of the site: an admin page
''' redirects to default.aspx until login, each kind of bad login shows its own message, a good one
''' lands on index.aspx, and the register button appears or not as config.xml says.
''' </summary>
<Collection("site")>
Public Class LoginTests
    Private ReadOnly site As SiteFixture

    Public Sub New(ByVal site As SiteFixture)
        Me.site = site
        site.ResetData()
    End Sub

    <Fact>
    Public Sub LoginChecksNameAndPasswordThenOpensTheAdminPages()
        Dim b As New Browser(site.BaseUrl)
        b.Get("zones.aspx")
        Assert.EndsWith("/default.aspx", b.Url.AbsolutePath)

        b.Login("admin", "wrong")
        Assert.Contains("Wrong password, please try again.", b.Html)
        b.Login("nobody", "admin")
        Assert.Contains("User name doesn't exist, please try again.", b.Html)

        b.Login("admin", "admin")
        Assert.EndsWith("/index.aspx", b.Url.AbsolutePath)
        b.Get("zones.aspx")
        Assert.EndsWith("/zones.aspx", b.Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub RegisterButtonFollowsTheConfig()
        Dim b As New Browser(site.BaseUrl)
        Assert.Contains("id=""Button3""", b.Get("default.aspx"))
        ' Edits the served copy's config.xml in place; the next test's constructor runs ResetData,
        ' which copies the shipped file back over it.
        File.WriteAllText(site.DataPath("config.xml"), File.ReadAllText(site.DataPath("config.xml")).Replace("<register>True", "<register>False"))
        Assert.DoesNotContain("id=""Button3""", b.Get("default.aspx"))
    End Sub
End Class
