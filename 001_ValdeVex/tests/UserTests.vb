Imports System.Data

<Collection("site")>
Public Class UserTests
    Private ReadOnly site As SiteFixture

    Public Sub New(ByVal site As SiteFixture)
        Me.site = site
        site.ResetData()
        ' Appends a moderator after the shipped admin, so the data has two users: admin, then mod.
        File.WriteAllText(site.DataPath("users.xml"), File.ReadAllText(site.DataPath("users.xml")).Replace("</users>", "<user><name>mod</name><first>M</first><last>L</last><password>pw</password><email>m@x</email><type>Moderator</type></user></users>"))
    End Sub

    Private Function Users() As String()
        ' One string per user, as name:first:password:type, in file order.
        Return site.Table("users.xml", "user").Rows.Cast(Of DataRow).Select(Function(r) String.Join(":", {"name", "first", "password", "type"}.Select(Function(c) CStr(r(c))))).ToArray()
    End Function

    <Fact>
    Public Sub AdministratorAddsEditsAndDeletesUsers()
        Dim b As New Browser(site.BaseUrl)
        b.Login("admin", "admin")
        b.Get("newsusers.aspx")
        Assert.Contains(">mod<", b.Html)
        ' An image button is clicked by posting its coordinates.
        b.Post("ImageButton1.x", "1", "ImageButton1.y", "1")
        b.Post("txtUser", "bob", "txtFirst", "Bob", "txtPassword", "pw2", "type", "Moderator", "Button1", "Save")
        Assert.Equal({"admin:Site:admin:Administrator", "mod:M:pw:Moderator", "bob:Bob:pw2:Moderator"}, Users())

        ' Click counts the matching links on the page; the edit row's inputs are then posted under
        ' the grid's naming-container names, and the asserts show the edit lands on bob's row.
        b.Click("Edit", 1)
        b.Click("Update", 0, "UserGrid$ctl02$ctl00", "Robert", "UserGrid$ctl02$cmbtype", "Administrator")
        Assert.Equal("bob:Robert:pw2:Administrator", Users()(2))

        ' The confirm only runs in a browser's script; Browser posts the delete without it.
        Assert.Contains("return confirm(&#39;Are you sure you want to delete this user?&#39;);", b.Html)
        Dim other As New Browser(site.BaseUrl)
        other.Login("admin", "admin")
        other.Get("newsusers.aspx")
        b.Click("Delete", 2)
        Assert.Equal({"admin:Site:admin:Administrator", "bob:Robert:pw2:Administrator"}, Users())
        ' other still shows the page it loaded before b's delete, so it posts a row position from
        ' a stale list; the asserts show that bob is still listed and the file is unchanged.
        other.Click("Delete", 2)
        Assert.Contains(">bob<", other.Html)
        Assert.Equal({"admin:Site:admin:Administrator", "bob:Robert:pw2:Administrator"}, Users())
    End Sub

    <Fact>
    Public Sub ModeratorSeesOnlyHisRowAndStaysModerator()
        Dim b As New Browser(site.BaseUrl)
        b.Login("mod", "pw")
        b.Get("newsusers.aspx")
        Assert.Contains("My details", b.Html)
        Assert.DoesNotContain(">admin<", b.Html)
        Assert.DoesNotContain("cmdDel", b.Html)
        b.Click("Edit", 0)
        ' A moderator sees one row, so the edit inputs sit under ctl01; the type posted as
        ' Administrator is not kept, while the first name is.
        b.Click("Update", 0, "UserGrid$ctl01$ctl00", "Max", "UserGrid$ctl01$cmbtype", "Administrator")
        Assert.Equal("mod:Max:pw:Moderator", Users()(1))
    End Sub

    <Fact>
    Public Sub RegisteredNameBecomesModeratorAndTakenNameIsRefused()
        Dim b As New Browser(site.BaseUrl)
        b.Get("default.aspx")
        ' Button3 is the register button that LoginTests checks against config.xml.
        b.Post("Button3", "Register")
        b.Post("txtUser", "mod", "txtPassword", "x", "Button1", "Register")
        Assert.Contains("User name already exists, please try another.", b.Html)
        b.Post("txtUser", "new", "txtFirst", "N", "txtPassword", "pw3", "Button1", "Register")
        ' The registered user is appended after admin and mod with type Moderator.
        Assert.Equal("new:N:pw3:Moderator", Users()(2))
        b.Login("new", "pw3")
        Assert.EndsWith("/index.aspx", b.Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub SiteSettingsAreSavedAndRegistrationFollowsThem()
        Dim b As New Browser(site.BaseUrl)
        b.Login("admin", "admin")
        b.Get("config.aspx")
        Dim values = {"allow_registration", "No", "smtpserver", "mail.local", "rsstitle", "T", "rssdesc", "D", "rsscopy", "C"}
        b.Post(values.Concat({"save", "Save"}).ToArray())
        b.Get("config.aspx")
        For i = 0 To values.Length - 1 Step 2
            ' Reads each saved value back from the reloaded form, with Fields taking each select's
            ' selected option.
            Assert.Equal(values(i + 1), b.Fields()(values(i)))
        Next
        ' A fresh Browser, not logged in, sees the login page without the register button.
        Assert.DoesNotContain("id=""Button3""", New Browser(site.BaseUrl).Get("default.aspx"))
    End Sub
End Class
