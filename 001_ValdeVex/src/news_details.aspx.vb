Option Explicit On 

Imports System
Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports eWorld.UI

Imports FredCK.FCKeditorV2

''' <summary>
''' Edits one news item from data/news.xml: Page_Load fills the form by query-string id, AddNew
''' clears it, and SaveNews inserts or updates the item by the id held in news_id.
''' </summary>
Public Class NewsDetails

  Inherits Page


  Protected WithEvents btndelete As Button
  Protected WithEvents btnpreview As Button
  Protected WithEvents news_id As TextBox
  Protected WithEvents news_titel As TextBox
  Protected WithEvents news_sum As TextBox
  Protected WithEvents date2 As TextBox
  Protected WithEvents news_source As TextBox

  Protected WithEvents FCKeditor1 As FCKeditor
  Protected WithEvents show_zones As DropDownList
  Protected WithEvents [from] As CalendarPopup
  Protected WithEvents todate As CalendarPopup

  Dim dsDetails As New DataSet()
  Dim rowIndex As Integer
  Dim newsid As Integer
  Dim dvDetails As DataView

  Dim newsTable As DataTable

  Public Sub Page_Load(ByVal Sender As Object, ByVal E As EventArgs)
    If Not Page.IsPostBack Then
      ' Zones are bound first so that FindByValue below has items to search.
      GetZones()
      newsid = CType(Request.QueryString("id"), Integer)

      dsDetails.ReadXml(MapPath("data/news.xml"))
      dvDetails = New DataView(dsDetails.Tables("newsitem"))
      ' With no stored rows, or with an id that is not found, the form gets new-item defaults: id
      ' "0", empty text, and dates from now to one month later.
      If dvDetails.Count > 0 Then
        dvDetails.Sort = "newsid"
        rowIndex = dvDetails.Find(newsid)
        If rowIndex = -1 Then
          ' "0" marks an unsaved item; SaveNews then finds no row and inserts, and btndelete_Click
          ' ignores it.
          news_id.Text = "0"
          news_titel.Text = ""
          FCKeditor1.Value = ""

          [from].SelectedDate = DateTime.Now
          todate.SelectedDate = DateTime.Now.AddMonths(1)
          [from].VisibleDate = DateTime.Now
          todate.VisibleDate = DateTime.Now.AddMonths(1)

          news_source.Text = ""
          show_zones.SelectedIndex = 0
        Else
          news_id.Text = dvDetails(rowIndex)("newsid").ToString()
          news_titel.Text = dvDetails(rowIndex)("newstitle").ToString()
          news_sum.Text = dvDetails(rowIndex)("newssum").ToString()
          FCKeditor1.Value = dvDetails(rowIndex)("newscontent").ToString()

          [from].SelectedDate = dvDetails(rowIndex)("datefrom")
          [from].VisibleDate = [from].SelectedDate
          todate.SelectedDate = dvDetails(rowIndex)("dateto")
          todate.VisibleDate = todate.SelectedDate
          news_source.Text = dvDetails(rowIndex)("newssource").ToString()
          ' If the stored zone is not in the list, FindByValue returns Nothing and IndexOf gives
          ' -1, which leaves no zone selected.
          show_zones.SelectedIndex = show_zones.Items.IndexOf(show_zones.Items.FindByValue(dvDetails(rowIndex)("zone")))
        End If
      Else
        news_id.Text = "0"
        news_titel.Text = ""
        news_sum.Text = ""
        FCKeditor1.Value = ""

        [from].SelectedDate = DateTime.Now
        todate.SelectedDate = DateTime.Now.AddMonths(1)
        [from].VisibleDate = DateTime.Now
        todate.VisibleDate = DateTime.Now.AddMonths(1)
        news_source.Text = ""
        show_zones.SelectedIndex = 0
      End If
    End If
    ' This runs on every request before any click handler, so an id assigned by SaveNews in the
    ' same postback reaches the preview script only on the next request.
    btnpreview.Attributes.Add("onClick", "showPreview(" & news_id.Text & ");")
  End Sub

  ''' <summary>
  ''' Only resets the form; nothing is written until SaveNews runs with news_id still "0".
  ''' </summary>
  Public Sub AddNew(ByVal Sender As Object, ByVal E As EventArgs)
    news_id.Text = "0"
    news_titel.Text = ""
    news_sum.Text = ""
    FCKeditor1.Value = ""

    [from].SelectedDate = DateTime.Now
    todate.SelectedDate = DateTime.Now.AddMonths(1)
    [from].VisibleDate = DateTime.Now
    todate.VisibleDate = DateTime.Now.AddMonths(1)
    news_source.Text = ""
    show_zones.SelectedIndex = 0
  End Sub

  Public Sub SaveNews(ByVal Sender As Object, ByVal E As EventArgs)
      Dim dataID As Integer
      Dim rowIndex As Integer
      If Page.IsValid Then
          dataID = CType(news_id.Text, Integer)
          Dim dsNews As New DataSet()
          Dim dvNews As DataView

          dsNews.ReadXml(MapPath("data/news.xml"))
          dvNews = New DataView(dsNews.Tables("newsitem"))

          If dvNews.Count > 0 Then
              dvNews.Sort = "newsid"
              rowIndex = dvNews.Find(dataID)
              ' Find returns a position in the sorted view, but the updates below index the
              ' table's own row order, so the position is converted. For example, if id 7 sorts
              ' second but is stored third, 1 becomes 2.
              If rowIndex <> -1 Then rowIndex = dsNews.Tables("newsitem").Rows.IndexOf(dvNews(rowIndex).Row)

          Else
              ' newRow(0) to newRow(8) below are assigned by position, so they follow this column
              ' order.
              Dim nTable As New DataTable("newsitem")
              nTable.Columns.Add("newsid")
              nTable.Columns.Add("newstitle")
              nTable.Columns.Add("newssum")
              nTable.Columns.Add("newscontent")
              nTable.Columns.Add("datefrom")
              nTable.Columns.Add("dateto")

              nTable.Columns.Add("newssource")
              nTable.Columns.Add("user")
              nTable.Columns.Add("zone")
              dsNews.Tables.Add(nTable)
              rowIndex = -1

          End If

          ' An empty session user abandons the session and redirects before anything is written;
          ' Redirect ends the response, so the write below is not reached.
          If Session("user") = "" Then
              Session.Abandon()
              Response.Redirect("timeout.aspx")
          End If

          If rowIndex = -1 Then
              Dim newID As Integer
              ' The new id is one more than the largest existing id, or 1 when there are none. For
              ' example, ids 3, 9 and 5 give 1→4, then 4→10, and 5 changes nothing, so the result
              ' is 10.
              If dvNews.Count > 0 Then
                  newID = 1
                  For Each drvNews As DataRowView In dvNews
                      If CType(drvNews("newsid"), Integer) >= newID Then newID = CType(drvNews("newsid"), Integer) + 1
                  Next
              Else
                  newID = 1
              End If

              Dim newRow As DataRow
              newRow = dsNews.Tables("newsitem").NewRow()
              newRow(0) = newID
              newRow(1) = news_titel.Text

              newRow(2) = news_sum.Text
              newRow(3) = FCKeditor1.Value

              ' Dates are stored as short-date strings in the current culture.
              newRow(4) = [from].SelectedDate.ToShortDateString

              newRow(5) = todate.SelectedDate.ToShortDateString
              newRow(6) = news_source.Text

              newRow(7) = Session("user").ToString()
              newRow(8) = show_zones.SelectedItem.Value

              dsNews.Tables("newsitem").Rows.Add(newRow)
              dsNews.Tables("newsitem").AcceptChanges()

              ' Writing the new id back means a second save from the same form updates this row
              ' instead of adding another.
              news_id.Text = CType(newID, String)

          Else

              dsNews.Tables("newsitem").Rows(rowIndex)("newstitle") = news_titel.Text
              ' This is the same id that located the row, so the row keeps its key.
              dsNews.Tables("newsitem").Rows(rowIndex)("newsid") = news_id.Text
              dsNews.Tables("newsitem").Rows(rowIndex)("newssum") = news_sum.Text
              dsNews.Tables("newsitem").Rows(rowIndex)("datefrom") = [from].SelectedDate.ToShortDateString
              dsNews.Tables("newsitem").Rows(rowIndex)("dateto") = todate.SelectedDate.ToShortDateString

              dsNews.Tables("newsitem").Rows(rowIndex)("newscontent") = FCKeditor1.Value
              dsNews.Tables("newsitem").Rows(rowIndex)("newssource") = news_source.Text
              dsNews.Tables("newsitem").Rows(rowIndex)("user") = Session("user").ToString()

              dsNews.Tables("newsitem").Rows(rowIndex)("zone") = show_zones.SelectedItem.Value

          End If
          ' The whole file is rewritten for both inserts and updates, and nothing is written when
          ' page validation fails.
          dsNews.WriteXml(MapPath("data/news.xml"))
      End If
  End Sub

  Public Sub ShowPreview(ByVal Sender As Object, ByVal E As EventArgs)

  End Sub


  Sub btndelete_Click(sender As Object, e As EventArgs)
    ' Only a positive id redirects, so an unsaved item ("0") stays on this page.
    If CType(news_id.Text, Double) > 0 Then
      Response.Redirect("news_delete.aspx?id=" + news_id.Text)
    End If
  End Sub

  ''' <summary>
  ''' Fills the zone list from data/zones.xml, sorted by description, with the description as text
  ''' and the id as value; if the file yields no tables, the list stays empty.
  ''' </summary>
  Sub GetZones()
    Dim dsZones = New DataSet
    show_zones.Items.Clear()
    dsZones.Clear()
    dsZones.ReadXml(MapPath("data/zones.xml"))
    If dsZones.Tables.Count <> 0 Then
      Dim dv = New DataView(dsZones.Tables("zone"))
      dv.Sort = "description asc"
      show_zones.DataSource = dv
      show_zones.DataTextField = "description"
      show_zones.DataValueField = "id"
      show_zones.DataBind()

    End If

  End Sub


End Class
