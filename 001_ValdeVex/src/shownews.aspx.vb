Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing
Imports MelbeTia.ServerControls

Public Class ShowNews
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Holds the zone rows read from data/settings.xml. The file is read again on every request.
    ''' </summary>
    Dim dsSettings As New DataSet
    Dim dsDetails As New DataSet
    Dim dvDetails As DataView
    Dim scrollspeed As Integer
    Dim scrolldelay As Integer
    Dim itemnumber As Integer
    Dim docwidth As Integer
    Dim docheight As Integer
    Dim borderwidth As Integer
    Dim fontsize As Integer
    ''' <summary>
    ''' These three flags use zero for on. A showticker of 0 picks the ticker, and a showdates or
    ''' showsum of 0 adds the date or the summary to each item.
    ''' </summary>
    Dim showticker As Integer
    Dim showdates As Integer
    Dim showsum As Integer
    Dim sorting As Integer
    Dim bgcolor As String
    Dim fgcolor As String
    Dim bdcolor As String
    Dim fontname As String
    Dim tickermode As String
    Dim bold As Boolean
    Dim italic As Boolean
    ''' <summary>
    ''' GetSettings resolves this from the query string. GetNews filters by it, and SetScroller puts
    ''' it in each read-more link.
    ''' </summary>
    Protected zone As Integer

    Protected WithEvents NewsGrid As DataGrid
    Protected WithEvents BodyTag As HtmlGenericControl
    Protected WithEvents NitroScroll1 As NitroScroll

    ''' <summary>
    ''' GetSettings must run first, because GetNews reads zone and sorting, and the branch below
    ''' reads showticker, and GetSettings sets all three. A showticker of 0 shows the ticker, and
    ''' any other value shows the paged grid.
    ''' </summary>
    Sub Page_Load(ByVal Sender As Object, ByVal E As EventArgs)
        GetSettings()
        GetNews()
        If showticker = 0 Then
            SetScroller()
        Else
            SetGrid()
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when showdates is zero, which follows the zero-means-on convention.
    ''' </summary>
    Function ShowDate() As Boolean
        If showdates = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns True only when showsum is zero, so the default of 0 from setDefault keeps summaries
    ''' on.
    ''' </summary>
    Function ShowSummary() As Boolean
        If showsum = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Sub GetSettings()
        dsSettings.ReadXml(MapPath("data/settings.xml"))
        ' CInt of a missing query value gives 0, so a request without zone falls back to zone 1,
        ' the same as one with zone=0.
        zone = CInt(Request.QueryString("zone"))
        If zone = 0 Then
            zone = 1
        End If
        Dim dvsettings As New DataView(dsSettings.Tables("zone"))
        dvsettings.RowFilter = "id = " & zone
        ' An unknown zone id matches no row. setDefault then fills every setting, and the reads
        ' below are skipped.
        If dvsettings.Count = 0 Then
            setDefault()
            Exit Sub
        End If
        ' Each column value is assigned through VB's implicit conversion to the Integer, Boolean
        ' or String type of its field, so each column must hold a value that converts to that
        ' type.
        showdates = dvsettings(0).Item("show-date")
        showticker = dvsettings(0).Item("use-ticker")
        scrollspeed = dvsettings(0).Item("scrollspeed")
        scrolldelay = dvsettings(0).Item("scrolldelay")
        docwidth = dvsettings(0).Item("width")
        docheight = dvsettings(0).Item("height")
        borderwidth = dvsettings(0).Item("border")
        bgcolor = dvsettings(0).Item("bgcolor").ToString
        fontname = dvsettings(0).Item("font").ToString
        fontsize = dvsettings(0).Item("font-adjust")
        fgcolor = dvsettings(0).Item("fgcolor").ToString
        bdcolor = dvsettings(0).Item("bdcolor").ToString
        bold = dvsettings(0).Item("bold")
        italic = dvsettings(0).Item("italic")
        sorting = dvsettings(0).Item("sorting")
        showsum = dvsettings(0).Item("summary")
        tickermode = dvsettings(0).Item("mode")
        itemnumber = dvsettings(0).Item("itemnumber")
        ' The zone's padding value goes to both the left and the top margin attributes of the body
        ' tag.
        BodyTag.Attributes.Add("LeftMargin", dvsettings(0).Item("padding"))
        BodyTag.Attributes.Add("TopMargin", dvsettings(0).Item("padding"))
    End Sub

    ' The defaults that NewsSettings offers for a zone with no saved row.
    Sub setDefault()
        ' With showdates and showticker at 1, a zone with no settings row shows the paged grid
        ' without dates. showsum at 0 still shows summaries.
        showdates = 1
        showticker = 1
        scrollspeed = 2000
        scrolldelay = 2000
        docwidth = 200
        docheight = 200
        borderwidth = 1
        bgcolor = "#FFFFFF"
        fontname = "Arial"
        fontsize = 3
        fgcolor = "#000000"
        bdcolor = "#FFFFFF"
        bold = False
        italic = False
        sorting = 0
        showsum = 0
        tickermode = "Fade"
        itemnumber = 10
        BodyTag.Attributes.Add("LeftMargin", "5")
        BodyTag.Attributes.Add("TopMargin", "5")
    End Sub

    Sub GetNews()
        dsDetails.ReadXml(MapPath("data/news.xml"))
        If dsDetails.Tables.Count > 0 Then
            dvDetails = New DataView(dsDetails.Tables("newsitem"))
            Dim today As String = DateTime.Now.ToShortDateString()
            ' Keeps items of the current zone whose datefrom to dateto range takes in today's
            ' short-date text. If news.xml yields no tables, dvDetails stays Nothing.
            dvDetails.RowFilter = "zone = " & zone & " And datefrom <= '" & today & "' And dateto >= '" & today & "'"
            ' A sorting of 0 lists the oldest start date first, and any other value lists the
            ' newest first.
            If sorting = 0 Then
                dvDetails.Sort = "datefrom asc"
            Else
                dvDetails.Sort = "datefrom desc"
            End If
        End If
    End Sub

    Sub SetGrid()
        NitroScroll1.Visible = False
        NewsGrid.Visible = True
        NewsGrid.BackColor = Color.FromName(bgcolor)
        NewsGrid.BorderWidth = Unit.Pixel(borderwidth)
        NewsGrid.Width = Unit.Pixel(docwidth)
        NewsGrid.Height = Unit.Pixel(docheight)
        NewsGrid.Font.Name = fontname
        NewsGrid.Font.Size = FontUnit.Parse(CStr(fontsize))
        NewsGrid.ForeColor = Color.FromName(fgcolor)
        NewsGrid.ItemStyle.Font.Bold = bold
        NewsGrid.ItemStyle.Font.Italic = italic
        ' itemnumber sets how many rows each grid page holds.
        NewsGrid.PageSize = itemnumber
        NewsGrid.BorderColor = Color.FromName(bdcolor)
        NewsGrid.DataSource = dvDetails
        ' Binding happens only on the first request, so page changes are left to NewsGridPaging.
        ' DataSource is still set each time because dvDetails is rebuilt on every request.
        If Not Page.IsPostBack Then
            NewsGrid.DataBind()
        End If
    End Sub

    Sub SetScroller()
        NewsGrid.Visible = False
        NitroScroll1.Visible = True
        NitroScroll1.Width = Unit.Pixel(docwidth)
        NitroScroll1.Height = Unit.Pixel(docheight)
        NitroScroll1.BorderWidth = Unit.Pixel(borderwidth)
        NitroScroll1.BackColor = Color.FromName(bgcolor)
        NitroScroll1.Font.Name = fontname
        NitroScroll1.Font.Size = FontUnit.Parse(CStr(fontsize))
        NitroScroll1.BorderColor = Color.FromName(bdcolor)
        NitroScroll1.EffectDelay = scrollspeed
        NitroScroll1.ScrollDelay = scrolldelay
        NitroScroll1.ForeColor = Color.FromName(fgcolor)
        Dim row As DataRowView
        Dim finalitem As String
        ' Fade runs from the background colour to the foreground colour, read with
        ' ColorTranslator.FromHtml so hex values such as #FFFFFF work. A mode other than Fade or
        ' Scroll leaves Mode unchanged.
        Select Case tickermode
            Case "Fade"
                NitroScroll1.Mode = ScrollMode.Fade
                NitroScroll1.FadeStartColor = System.Drawing.ColorTranslator.FromHtml(bgcolor)
                NitroScroll1.FadeEndColor = System.Drawing.ColorTranslator.FromHtml(fgcolor)
            Case "Scroll"
                NitroScroll1.Mode = ScrollMode.Scroll
        End Select
        ' This is the same guard as in GetNews, since dvDetails exists only when news.xml had
        ' tables. A filter that matches nothing leaves the ticker empty and shows no message.
        If dsDetails.Tables.Count > 0 Then
            For Each row In dvDetails
                ' Each item is built as HTML. With dates, summary, bold and italic all on, it
                ' becomes <i><b>datefrom<br>title<br>summary</b></i> followed by the read-more
                ' link.
                If showdates = 0 Then
                    finalitem = row("datefrom") & "<br>" & row("newstitle")
                Else
                    finalitem = row("newstitle")
                End If
                If showsum = 0 And Not row("newssum") = "" Then
                    finalitem = finalitem & "<br>" & row("newssum")
                End If
                If bold = True Then finalitem = "<b>" & finalitem & "</b>"
                If italic = True Then finalitem = "<i>" & finalitem & "</i>"
                ' The link opens showdetails.aspx in a new window and passes the item's newsid and
                ' the current zone.
                finalitem = finalitem & "<br /><a class='readmore' href='showdetails.aspx?id=" & row("newsid") & "&zone=" & zone & "' target='_blank'>[Read more...]</a>"
                NitroScroll1.Items.Add(finalitem)
            Next
        Else
            NitroScroll1.Visible = False
            Response.Write("No news items available")
        End If
    End Sub

    ''' <summary>
    ''' Moves to the page the grid asked for and rebinds against the view that Page_Load rebuilt in
    ''' this request.
    ''' </summary>
    Sub NewsGridPaging(ByVal sender As Object, ByVal e As DataGridPageChangedEventArgs)
        NewsGrid.CurrentPageIndex = e.NewPageIndex
        NewsGrid.DataBind()
    End Sub

End Class
