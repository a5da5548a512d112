' Lets each news zone have its own display settings, kept in an XML file. GetZones fills the zone
' dropdown from data/zones.xml. GetSettings then finds the selected zone's row in
' data/settings.xml and copies it into the form controls, or fills in defaults when the zone has
' no row. SaveSettings reads the settings file again, updates that zone's row or adds a new one,
' and writes the whole dataset back. GetZones must run before GetSettings, because GetSettings
' reads cmbZones.SelectedItem. The rowIndex and dsSettings fields are shared by the load and save
' paths.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class NewsSettings
Inherits System.Web.UI.Page

    ''' <summary>
    ''' Holds whatever data/zones.xml contains; it is cleared before each read so items are not
    ''' duplicated.
    ''' </summary>
    Dim dsZones As New DataSet
    Dim dvZones As DataView
    ''' <summary>
    ''' Position of the selected zone's row. GetSettings uses it as an index into the sorted view,
    ''' while SaveSettings turns it into an index into the underlying table before writing.
    ''' </summary>
    Dim rowIndex As Integer
    ''' <summary>
    ''' Filled by ReadXml in GetSettings and SaveSettings. It is a page field, so each request
    ''' starts with an empty dataset.
    ''' </summary>
    Dim dsSettings As New DataSet

    ''' <summary>
    ''' The form is filled only on the first request. Load runs before postback event handlers, so
    ''' reloading on a postback would overwrite the user's edits before SaveSettings reads them.
    ''' </summary>
    Public Sub Page_Load(ByVal Sender As Object, ByVal E As EventArgs)
        If Not Page.IsPostBack Then
            GetZones()
            GetSettings()
        End If
    End Sub

    Sub GetZones()

        cmbZones.Items.Clear()
        dsZones.Clear()

        ' ReadXml creates one table per repeating element name, so the zone entries become the
        ' table "zone" used below.
        dsZones.ReadXml(MapPath("data/zones.xml"))

        ' If the file yields no tables, the dropdown is left with no items.
        If dsZones.tables.count <> 0 Then
            dvZones = New DataView(dsZones.Tables("zone"))
            ' Zones appear in the list by description, but each item's value is the zone id that
            ' the settings lookups use.
            dvZones.Sort = "description asc"
            
            cmbZones.DataSource = dvZones
            cmbZones.DataTextField = "description"
            cmbZones.DataValueField = "id"

            ' After binding with no explicit selection, a DropDownList selects its first item, so
            ' the first description alphabetically becomes the current zone.
            cmbZones.DataBind()
        End If
    End Sub

    Sub GetSettings()
        dsSettings.ReadXml(MapPath("data/settings.xml"))
        Dim tableView As New DataView(dsSettings.Tables("zone"))
        ' If there are no settings rows at all, the controls keep their markup values.
        If tableView.Count > 0 Then
            tableView.Sort = "id"
            ' Find needs the view sorted on the key column and returns the row's position in that
            ' sorted view, or -1. Example: for stored ids "3" and "7", selecting "7" returns 1.
            rowIndex = tableView.Find(cmbZones.SelectedItem.Value)

            If rowIndex = -1 Then
                'defaults
                show_date.SelectedIndex = 1
                show_ticker.SelectedIndex = 1
                tickersettings.Visible = False
                listsettings.Visible = True
                tickermode.SelectedIndex = 0
                scrollspeed.Text = "2000"
                scrolldelay.Text = "2000"
                width.Text = "200"
                height.Text = "200"
                border.Text = "1"
                padding.Text = "5"
                bgcolor.Text = "#FFFFFF"
                bdcolor.Text = "#FFFFFF"
                font.SelectedIndex = 0
                font_size.Text = "3"
                fontweight.Items(0).Selected = False
                fontweight.Items(1).Selected = False
                fgcolor.Text = "#000000"
                itemnumber.Text = "10"
                rbSorting.SelectedIndex = 0
                show_sum.SelectedIndex = 0
                dshow_date.SelectedIndex = 0
                dbgcolor.Text = "#FFFFFF"
                dfont.Text = "Tahoma"
                dfont_size.Text = "12"
                dfgcolor.Text = "#000000"
                dfontweight.Items(0).Selected = False
                dfontweight.Items(1).Selected = False
                allowemail.SelectedIndex = 0
                dwinh.Text = "400"
                dwinw.Text = "400"

            Else

                ' Values read from XML arrive as text, and VB converts them when they are
                ' assigned. For example, "1" becomes SelectedIndex 1, and "True" written by
                ' SaveSettings becomes a checked item at the bold and italic lines.
                show_date.SelectedIndex = tableView(rowIndex).Item("show-date")
                show_ticker.SelectedIndex = tableView(rowIndex).Item("use-ticker")
                ' Applies the same panel rule as setView: index 1 shows only the list settings,
                ' and any other index shows only the ticker settings.
                If show_ticker.SelectedIndex = 1 Then
                    tickersettings.Visible = False
                    listsettings.Visible = True
                Else
                    tickersettings.Visible = True
                    listsettings.Visible = False
                End If

                ' The stored mode is the tickermode item text saved by SaveSettings. A value other
                ' than "Fade" or "Scroll" leaves the current selection unchanged.
                Dim mode As String = tableView(rowIndex).Item("mode").ToString

                Select Case mode
                    Case "Fade"
                        tickermode.SelectedIndex = 0
                    Case "Scroll"
                        tickermode.SelectedIndex = 1
                End Select

                scrollspeed.Text = tableView(rowIndex).Item("scrollspeed").ToString
                scrolldelay.Text = tableView(rowIndex).Item("scrolldelay").ToString
                width.Text = tableView(rowIndex).Item("width").ToString
                height.Text = tableView(rowIndex).Item("height").ToString
                border.Text = tableView(rowIndex).Item("border").ToString
                padding.Text = tableView(rowIndex).Item("padding").ToString
                bgcolor.Text = tableView(rowIndex).Item("bgcolor").ToString
                bdcolor.Text = tableView(rowIndex).Item("bdcolor").ToString

                ' The stored font is the font item value saved by SaveSettings. A name not listed
                ' here leaves the current selection unchanged.
                Dim fontname As String = tableView(rowIndex).Item("font").ToString
                Select Case fontname
                    Case "Arial"
                        font.SelectedIndex = 0
                    Case "Tahoma"
                        font.SelectedIndex = 1
                    Case "Times"
                        font.SelectedIndex = 2
                    Case "Verdana"
                        font.SelectedIndex = 3
                End Select

                ' The "font-adjust" column feeds font_size, and "itemnumber", "sorting" and
                ' "summary" feed the list controls. The column names must match the ones
                ' SaveSettings writes.
                font_size.Text = tableView(rowIndex).Item("font-adjust").ToString
                fontweight.Items(0).Selected = tableView(rowIndex).Item("bold")
                fontweight.Items(1).Selected = tableView(rowIndex).Item("italic")
                fgcolor.Text = tableView(rowIndex).Item("fgcolor").ToString

                itemnumber.Text = tableView(rowIndex).Item("itemnumber").ToString
                rbSorting.SelectedIndex = tableView(rowIndex).Item("sorting")
                show_sum.SelectedIndex = tableView(rowIndex).Item("summary")

                dshow_date.SelectedIndex = tableView(rowIndex).Item("dshow-date")
                dbgcolor.Text = tableView(rowIndex).Item("dbgcolor").ToString
                dfont.Text = tableView(rowIndex).Item("dfont").ToString
                dfont_size.Text = tableView(rowIndex).Item("dfont-size").ToString
                dfgcolor.Text = tableView(rowIndex).Item("dfgcolor").ToString
                dfontweight.Items(0).Selected = tableView(rowIndex).Item("dbold")
                dfontweight.Items(1).Selected = tableView(rowIndex).Item("ditalic")
                allowemail.SelectedIndex = tableView(rowIndex).Item("allowemail")

                dwinh.Text = tableView(rowIndex).Item("dwinh")
                dwinw.Text = tableView(rowIndex).Item("dwinw")

            End If

        End If

    End Sub

    'add changes to dataset
    Sub SaveSettings(ByVal sender As Object, ByVal e As EventArgs)
        ' Nothing is read or written if any validator on the page has failed.
        If Page.IsValid Then

            ' Reloads the file so the write at the end includes every zone's current row, not just
            ' the one being edited.
            dsSettings.ReadXml(MapPath("data/settings.xml"))
            Dim tableView As New DataView(dsSettings.Tables("zone"))
            If tableView.Count > 0 Then
                tableView.Sort = "id"
                rowIndex = tableView.Find(cmbZones.SelectedItem.Value)
                If rowIndex <> -1 Then
                    ' Rows() uses table order, not the sorted view's order, so the view index is
                    ' mapped back to its row. Example: if the table holds ids "7","3", the sorted
                    ' view gives "7" index 1, but its table index is 0. The id column is never
                    ' rewritten because the row was found by it.
                    rowIndex = dsSettings.Tables("zone").Rows.IndexOf(tableView(rowIndex).Row)
                End If
            Else
                ' Creates the "zone" table with the same column names GetSettings reads, so the
                ' add path below has somewhere to put the new row.
                Dim zoneTable As New DataTable("zone")
                zoneTable.Columns.Add("id")
                zoneTable.Columns.Add("use-ticker")
                zoneTable.Columns.Add("scrollspeed")
                zoneTable.Columns.Add("scrolldelay")
                zoneTable.Columns.Add("show-date")
                zoneTable.Columns.Add("width")
                zoneTable.Columns.Add("height")
                zoneTable.Columns.Add("border")
                zoneTable.Columns.Add("padding")
                zoneTable.Columns.Add("bgcolor")
                zoneTable.Columns.Add("bdcolor")
                zoneTable.Columns.Add("font")
                zoneTable.Columns.Add("fgcolor")
                zoneTable.Columns.Add("bold")
                zoneTable.Columns.Add("italic")
                zoneTable.Columns.Add("sorting")
                zoneTable.Columns.Add("summary")
                zoneTable.Columns.Add("itemnumber")
                zoneTable.Columns.Add("font-adjust")
                zoneTable.Columns.Add("mode")

                zoneTable.Columns.Add("dbgcolor")
                zoneTable.Columns.Add("dshow-date")

                zoneTable.Columns.Add("dfont")
                zoneTable.Columns.Add("dfgcolor")
                zoneTable.Columns.Add("dfont-size")
                zoneTable.Columns.Add("allowemail")
                zoneTable.Columns.Add("dwinh")
                zoneTable.Columns.Add("dwinw")

                zoneTable.Columns.Add("dbold")
                zoneTable.Columns.Add("ditalic")

                dsSettings.Tables.Add(zoneTable)
                ' A new table has no row for this zone, so the add branch is forced.
                rowIndex = -1
            End If

            If rowIndex = -1 Then 'adding row
                ' The dropdown value is converted to Integer here. It is written to the XML as
                ' text and read back as text.
                Dim newZoneRowID As Integer = cmbZones.SelectedItem.Value
                Dim newRow As DataRow
                newRow = dsSettings.Tables("zone").NewRow

                newRow.Item("id") = newZoneRowID
                ' Radio lists are stored by selected index and checkbox items as True or False.
                ' GetSettings converts them back in the same way.
                newRow.Item("use-ticker") = show_ticker.SelectedIndex
                newRow.Item("scrollspeed") = scrollspeed.Text
                newRow.Item("scrolldelay") = scrolldelay.Text
                newRow.Item("show-date") = show_date.SelectedIndex
                newRow.Item("width") = width.Text
                newRow.Item("height") = height.Text
                newRow.Item("border") = border.Text
                newRow.Item("padding") = padding.Text
                newRow.Item("bgcolor") = bgcolor.Text
                newRow.Item("bdcolor") = bdcolor.Text
                newRow.Item("font") = font.SelectedItem.Value
                newRow.Item("fgcolor") = fgcolor.Text
                newRow.Item("bold") = fontweight.Items(0).Selected
                newRow.Item("italic") = fontweight.Items(1).Selected
                newRow.Item("sorting") = rbSorting.SelectedIndex
                newRow.Item("summary") = show_sum.SelectedIndex
                newRow.Item("itemnumber") = itemnumber.Text
                newRow.Item("font-adjust") = font_size.Text
                ' Stores the visible item text, which GetSettings compares against "Fade" and
                ' "Scroll".
                newRow.Item("mode") = tickermode.SelectedItem.Text

                newRow.Item("dbgcolor") = dbgcolor.Text
                newRow.Item("dshow-date") = dshow_date.SelectedIndex
                newRow.Item("dfont") = dfont.Text
                newRow.Item("dfgcolor") = dfgcolor.Text
                newRow.Item("dfont-size") = dfont_size.Text
                newRow.Item("allowemail") = allowemail.SelectedIndex

                newRow.Item("dwinh") = dwinh.Text
                newRow.Item("dwinw") = dwinw.Text

                newRow.Item("dbold") = dfontweight.Items(0).Selected
                newRow.Item("ditalic") = dfontweight.Items(1).Selected

                dsSettings.Tables("zone").Rows.Add(newRow)
                ' Marks the new row as unchanged before the dataset is written out.
                dsSettings.Tables("zone").AcceptChanges()

            Else
                'updating row
                dsSettings.Tables("zone").Rows(rowIndex)("use-ticker") = show_ticker.SelectedIndex
                ' Updates the existing row in place with the same column-to-control mapping as the
                ' add branch.
                dsSettings.Tables("zone").Rows(rowIndex)("scrollspeed") = scrollspeed.Text
                dsSettings.Tables("zone").Rows(rowIndex)("scrolldelay") = scrolldelay.Text
                dsSettings.Tables("zone").Rows(rowIndex)("show-date") = show_date.SelectedIndex
                dsSettings.Tables("zone").Rows(rowIndex)("width") = width.Text
                dsSettings.Tables("zone").Rows(rowIndex)("height") = height.Text
                dsSettings.Tables("zone").Rows(rowIndex)("border") = border.Text
                dsSettings.Tables("zone").Rows(rowIndex)("padding") = padding.Text
                dsSettings.Tables("zone").Rows(rowIndex)("bgcolor") = bgcolor.Text
                dsSettings.Tables("zone").Rows(rowIndex)("bdcolor") = bdcolor.Text
                dsSettings.Tables("zone").Rows(rowIndex)("font") = font.SelectedItem.Value
                dsSettings.Tables("zone").Rows(rowIndex)("fgcolor") = fgcolor.Text
                dsSettings.Tables("zone").Rows(rowIndex)("bold") = fontweight.Items(0).Selected
                dsSettings.Tables("zone").Rows(rowIndex)("italic") = fontweight.Items(1).Selected
                dsSettings.Tables("zone").Rows(rowIndex)("sorting") = rbSorting.SelectedIndex
                dsSettings.Tables("zone").Rows(rowIndex)("summary") = show_sum.SelectedIndex
                dsSettings.Tables("zone").Rows(rowIndex)("itemnumber") = itemnumber.Text
                dsSettings.Tables("zone").Rows(rowIndex)("font-adjust") = font_size.Text
                dsSettings.Tables("zone").Rows(rowIndex)("mode") = tickermode.SelectedItem.Text

                dsSettings.Tables("zone").Rows(rowIndex)("dbgcolor") = dbgcolor.Text
                dsSettings.Tables("zone").Rows(rowIndex)("dshow-date") = dshow_date.SelectedIndex
                dsSettings.Tables("zone").Rows(rowIndex)("dfont") = dfont.Text
                dsSettings.Tables("zone").Rows(rowIndex)("dfgcolor") = dfgcolor.Text
                dsSettings.Tables("zone").Rows(rowIndex)("dfont-size") = dfont_size.Text
                dsSettings.Tables("zone").Rows(rowIndex)("allowemail") = allowemail.SelectedIndex

                dsSettings.Tables("zone").Rows(rowIndex)("dwinh") = dwinh.Text
                dsSettings.Tables("zone").Rows(rowIndex)("dwinw") = dwinw.Text

                dsSettings.Tables("zone").Rows(rowIndex)("dbold") = dfontweight.Items(0).Selected
                dsSettings.Tables("zone").Rows(rowIndex)("ditalic") = dfontweight.Items(1).Selected

            End If
            ' Overwrites the settings file with every row in the dataset, including other zones'
            ' rows read at the start of this method.
            dsSettings.WriteXml(MapPath("data/settings.xml"))
        End If
    End Sub

    ''' <summary>
    ''' Switches which settings panel is visible without reloading stored values. It uses the same
    ''' index 1 rule as GetSettings.
    ''' </summary>
    Sub setView(ByVal sender As Object, ByVal e As EventArgs)
        If show_ticker.SelectedIndex = 1 Then
            tickersettings.Visible = False
            listsettings.Visible = True
        Else
            tickersettings.Visible = True
            listsettings.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Reloads the form for the zone now selected. A zone with no stored row gets the defaults.
    ''' </summary>
    Sub SetSelected(ByVal sender As Object, ByVal e As EventArgs)
        GetSettings()
    End Sub

    ''' <summary>
    ''' These fields are matched by name to the controls declared in the page markup, and the code
    ''' above reads and writes them directly.
    ''' </summary>
    Protected WithEvents dshow_date As RadioButtonList
    Protected WithEvents allowemail As RadioButtonList
    Protected WithEvents show_date As RadioButtonList
    Protected WithEvents show_ticker As RadioButtonList
    Protected WithEvents show_sum As RadioButtonList
    Protected WithEvents rbSorting As RadioButtonList

    Protected WithEvents tickermode As DropDownList
    Protected WithEvents font As DropDownList
 
    Protected WithEvents save As Button

    Protected WithEvents dbgcolor As TextBox
    Protected WithEvents dfont As TextBox
    Protected WithEvents dfgcolor As TextBox
    Protected WithEvents dfont_size As TextBox

    Protected WithEvents dwinh As TextBox
    Protected WithEvents dwinw As TextBox

    Protected WithEvents scrollspeed As TextBox
    Protected WithEvents scrolldelay As TextBox
    Protected WithEvents width As TextBox
    Protected WithEvents height As TextBox
    Protected WithEvents border As TextBox
    Protected WithEvents padding As TextBox
    Protected WithEvents bgcolor As TextBox
    Protected WithEvents fgcolor As TextBox
    Protected WithEvents bdcolor As TextBox
    Protected WithEvents font_size As TextBox
    ''' <summary>
    ''' Only one of these two panels is visible at a time, depending on show_ticker.
    ''' </summary>
    Protected WithEvents tickersettings As Panel
    Protected WithEvents listsettings As Panel
    Protected WithEvents itemnumber As TextBox
 

    ''' <summary>
    ''' In both checkbox lists, item 0 is bold and item 1 is italic, matching the "bold"/"italic"
    ''' and "dbold"/"ditalic" columns.
    ''' </summary>
    Protected WithEvents fontweight As CheckBoxList
    Protected WithEvents dfontweight As CheckBoxList
    ''' <summary>
    ''' Its selected value is the zone id that both GetSettings and SaveSettings look up.
    ''' </summary>
    Protected WithEvents cmbZones As DropDownList
End Class
