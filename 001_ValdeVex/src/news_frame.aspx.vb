Option Explicit On 

Imports System
Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Lists news items in a paged, sortable grid with date-status and zone filters; users who are not
''' administrators see only their own items.
''' </summary>
Public Class NewsFrame

  Inherits System.Web.UI.Page


  Protected WithEvents show_only As DropDownList
  Protected WithEvents show_zones As DropDownList
  Protected WithEvents newsgrid As DataGrid
  Protected WithEvents sort_order As TextBox
  Dim newslist = New DataSet
  Dim dvnewslist As DataView
  Dim SortField As String
  Dim filter As String
  Dim sortorder As Boolean

  Public Sub Page_Load()

    If Not IsPostBack Then
      filter = CType(ViewState("Filter"), String)
      ' On first load the default sort is by start date, with the current direction taken from
      ' sort_order.
      If ViewState("SortField") = "" Then
        ViewState("SortField") = "datefrom " & sort_order.Text
      End If
      BindGrid()
      GetZones()
    End If

  End Sub

  Sub BindGrid()

    newslist.ReadXml(MapPath("data/news.xml"))

    If newslist.Tables.Count > 0 Then
      dvnewslist = New DataView(newslist.Tables("newsitem"))
      ' The saved field and the direction in sort_order combine into one sort expression, e.g.
      ' "newstitle DESC".
      dvnewslist.Sort = ViewState("SortField") & " " & sort_order.Text

      filter = CType(ViewState("Filter"), String)
      ' For anyone but an administrator, a user match is ANDed onto any saved filter. Quotes are
      ' doubled so that O'Neil becomes 'O''Neil' in the filter literal.
      If Session("User_type") <> "Administrator" Then
        If filter = "" Then
          filter = "user = '" & Replace(CStr(Session("user")), "'", "''") & "'"
        Else
          filter = filter + " AND user = '" & Replace(CStr(Session("user")), "'", "''") & "'"

        End If
      End If

      dvnewslist.RowFilter = filter


      newsgrid.DataSource = dvnewslist
      newsgrid.DataBind()
    End If
  End Sub

  ''' <summary>
  ''' Returns a coming, active or old image tag by comparing the start and end dates with today's
  ''' date without a time; it returns an empty string if no branch matches.
  ''' </summary>
  Public Function DisplayImage(ByVal [from] As Date, ByVal to_date As Date) As String
    Dim active As String = String.Empty
    If [from] > Date.Now.ToShortDateString Then
      active = "<img src='images/comming.gif' alt='Comming' border='0' />"
    ElseIf [from] <= Date.Now.ToShortDateString And to_date >= Date.Now.ToShortDateString Then
      active = "<img src='images/active.gif' alt='Active' border='0' />"
    ElseIf to_date < Date.Now.ToShortDateString Then
      active = "<img src='images/old.gif' alt='Old' border='0' />"
    End If
    Return active

  End Function

  Sub NewsGrid_Sort(ByVal sender As Object, ByVal e As DataGridSortCommandEventArgs)
    ViewState("SortField") = e.SortExpression
    ' Sort Order Processing
    If CType(ViewState("SortOrder"), Boolean) = True Then
      sort_order.Text = "DESC"
      ViewState("SortOrder") = False
    Else
      sort_order.Text = "ASC"
      ViewState("SortOrder") = True
    End If
    BindGrid()
  End Sub

  Public Sub NewsGrid_Page(ByVal sender As Object, ByVal e As DataGridPageChangedEventArgs)
    ' A requested page past the page count falls back to the first page.
    If e.NewPageIndex > newsgrid.PageCount Then
      newsgrid.CurrentPageIndex = 0
    Else
      newsgrid.CurrentPageIndex = e.NewPageIndex
    End If
    BindGrid()
  End Sub

  Sub show_only_SelectedIndexChanged(sender As Object, e As EventArgs)
    Dim sValue As String = show_only.SelectedItem.Value
    If sValue = "All" Then
      filter = ""
    ElseIf sValue = "Active" Then
      ' These date filters compare the stored columns with today's short-date string.
      filter = "datefrom <= '" + Date.Now.ToShortDateString + "' And dateto >='" + Date.Now.ToShortDateString + "'"
    ElseIf sValue = "Old" Then
      filter = "dateto <'" + Date.Now.ToShortDateString + "'"
    ElseIf sValue = "Coming" Then
      filter = "datefrom > '" + Date.Now.ToShortDateString + "'"
    End If

    Dim sValue_zones As String = show_zones.SelectedItem.Value
    If sValue_zones <> "-- All --" Then
      If filter = "" Then
        filter = "zone=" + sValue_zones
      Else
        ' The zone value is compared unquoted and placed before any date condition.
        filter = "zone=" + sValue_zones + " And " + filter
      End If

    End If
    ' The filter is saved in ViewState so that sort and page postbacks reapply it through
    ' BindGrid. The page resets to 0 because the filtered list may have fewer pages.
    ViewState("Filter") = filter
    newsgrid.CurrentPageIndex = 0
    BindGrid()
  End Sub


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
      ' The catch-all item is added after binding and selected; show_only_SelectedIndexChanged
      ' checks for this exact text to skip the zone filter.
      show_zones.Items.Add("-- All --")
      show_zones.Items.FindByText("-- All --").Selected = True

    End If

  End Sub

End Class
