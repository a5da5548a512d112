Imports System.Drawing
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

''' <summary>
''' Lists, edits, deletes and adds user records kept in data/users.xml, loading them through a
''' DataSet and showing them in a DataGrid. Administrators see every user, the delete column and the
''' add icon, while other sessions see only the row whose name matches Session("user"). Every change
''' follows the same path: reread the XML file, change a row, write the whole file back, then call
''' BindGrid to reread and rebind. Edit mode relies on call order within one request, because
''' EditCommand stores the row's type in starttype and the BindGrid that follows reads it in
''' ItemDataBound.
''' </summary>
Public Class NewsUsers
    Inherits System.Web.UI.Page

    Protected WithEvents ImageButton1 As System.Web.UI.WebControls.ImageButton
    Protected WithEvents UserGrid As System.Web.UI.WebControls.DataGrid
    Protected WithEvents UserPanel As System.Web.UI.WebControls.Panel
    Protected WithEvents Button1 As System.Web.UI.WebControls.Button
    Protected WithEvents Button2 As System.Web.UI.WebControls.Button
    Protected WithEvents lblHeader As System.Web.UI.WebControls.Label
    Protected WithEvents Label5 As System.Web.UI.WebControls.Label
    Protected WithEvents txtUser As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtFirst As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtLast As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPassword As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtemail As System.Web.UI.WebControls.TextBox
    Protected WithEvents usertype As System.Web.UI.WebControls.DropDownList
    Protected WithEvents [type] As System.Web.UI.WebControls.DropDownList

    ''' <summary>
    ''' Shared by every method for the current request only. Each handler rereads the file into it,
    ''' so nothing carries over between postbacks.
    ''' </summary>
    Dim dsuser = New DataSet()
    Protected dvuser As DataView
    Dim rowindex As Integer
    Dim userTable As DataTable
    ''' <summary>
    ''' Set only by UserGrid_EditCommand and read by ItemDataBound during the same request's
    ''' BindGrid. On any other request it is empty.
    ''' </summary>
    Dim starttype As String

    ''' <summary>
    ''' The role check runs on every request. The grid is bound only on the first load; after that,
    ''' postbacks rely on view state and on handlers calling BindGrid.
    ''' </summary>
    Sub Page_Load()
        If Session("User_Type") = "Administrator" Then
            lblHeader.Text = "Users"
            Label5.Visible = True
            ImageButton1.Visible = True
        Else
            lblHeader.Text = "My details"
            Label5.Visible = False
            ImageButton1.Visible = False
        End If

        If Not IsPostBack Then
            'Put user code to initialize the page here
            BindGrid()
        End If
    End Sub


    Sub BindGrid()
        ' ReadXml appends to tables that already hold rows, so this clear stops rows from being
        ' duplicated after a handler has already read the file.
        dsuser.clear()
        dsuser.ReadXml(MapPath("data/users.xml"))
        dvuser = New DataView(dsuser.Tables("user"))
        ' When the file has no user rows, nothing is bound and the grid keeps whatever state it
        ' had.
        If dvuser.Count > 0 Then
            dvuser.Sort = "name"
            If Session("User_Type") <> "Administrator" Then
                ' Single quotes are doubled, so a name such as O'Neil becomes 'O''Neil' and stays
                ' one literal inside the filter expression.
                dvuser.RowFilter = "name = '" & Replace(CStr(Session("user")), "'", "''") & "'"
                ' Column 5 holds the cmdDel link, so only administrators see delete.
                UserGrid.Columns(5).Visible = False
            Else
                dvuser.RowFilter = ""
                UserGrid.Columns(5).Visible = True
            End If
            UserGrid.DataSource = dvuser
            UserGrid.DataBind()
        End If
    End Sub

    Sub UserGrid_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs)
        ' Only data rows carry the delete link. Header, footer and edit rows have no cmdDel
        ' control.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            Dim lnkdel As LinkButton = CType(e.Item.Cells(5).FindControl("cmdDel"), LinkButton)
            lnkdel.Attributes.Add("onclick", "return confirm('Are you sure you want to delete this user?');")

        End If

        If e.Item.ItemType = ListItemType.EditItem Then
            Dim cmb As DropDownList = CType(e.Item.FindControl("cmbtype"), DropDownList)
            ' Preselects the list entry whose text matches the type captured before edit mode
            ' began.
            cmb.SelectedIndex = cmb.Items.IndexOf(cmb.Items.FindByText(starttype))
        End If
    End Sub

    Sub UserGrid_EditCommand(ByVal sender As Object, ByVal e As DataGridCommandEventArgs)
        Dim typeLabel As Label = CType(e.Item.FindControl("lbltype"), Label)
        ' The label is read before BindGrid, because rebinding renders this row with edit controls
        ' instead of the label.
        starttype = typeLabel.Text
        UserGrid.EditItemIndex = e.Item.ItemIndex
        BindGrid()
    End Sub

    Sub UserGrid_CancelCommand(ByVal sender As Object, ByVal e As DataGridCommandEventArgs)
        UserGrid.EditItemIndex = -1
        BindGrid()
    End Sub

    Sub UserGrid_DeleteCommand(ByVal sender As Object, ByVal e As DataGridCommandEventArgs)
        ' Cell 0 shows the name as plain text, and that text is the key passed to Find.
        Dim strName As String = e.Item.Cells(0).Text
        DeleteUser(strName)
    End Sub

    Sub DeleteUser(ByVal username As String)
        dsuser.ReadXml(MapPath("data/users.xml"))
        dvuser = New DataView(dsuser.Tables("user"))
        dvuser.Sort = "name"
        ' Find searches the sort key "name" and returns -1 when no row matches. In that case
        ' nothing is deleted, but the file is still rewritten.
        rowindex = dvuser.Find(username)
        ' Delete marks the row as deleted, and WriteXml leaves deleted rows out of the saved file.
        If rowindex <> -1 Then dvuser(rowindex).Row.Delete()
        dsuser.WriteXML(MapPath("data/users.xml"))
        BindGrid()
    End Sub

    Sub UserGrid_UpdateCommand(ByVal sender As Object, ByVal e As DataGridCommandEventArgs)

        Dim strName As String = e.Item.Cells(0).Text
        ' Cell positions follow the grid's column layout, in which email is cell 3 and password
        ' cell 4, unlike the table's column order.
        Dim first As String = CType(e.Item.Cells(1).Controls(0), TextBox).Text
        Dim last As String = CType(e.Item.Cells(2).Controls(0), TextBox).Text
        Dim password As String = CType(e.Item.Cells(4).Controls(0), TextBox).Text
        Dim email As String = CType(e.Item.Cells(3).Controls(0), TextBox).Text
        Dim cmb As DropDownList = CType(e.Item.FindControl("cmbtype"), DropDownList)
        Dim usertype As String = cmb.SelectedItem.Value
        ' Non-administrators cannot change their own type. Whatever they chose is replaced by
        ' their current session role.
        If Session("User_Type") <> "Administrator" Then
            usertype = CStr(Session("User_Type"))
        End If
        UpdateUser(strName, first, last, password, email, usertype)
        UserGrid.EditItemIndex = -1
        BindGrid()
    End Sub

    Sub UpdateUser(ByVal username As String, ByVal firstname As String, ByVal lastname As String, ByVal password As String, ByVal email As String, ByVal usertype As String)
        Dim userRow As DataRow
        dsuser.ReadXml(MapPath("data/users.xml"))
        dvuser = New DataView(dsuser.Tables("user"))
        If dvuser.Count > 0 Then
            dvuser.Sort = "name"
            rowindex = dvuser.Find(username)
            'edit entry
        Else
            userTable = New DataTable("user")
            userTable.Columns.Add("name")
            userTable.Columns.Add("first")
            userTable.Columns.Add("last")
            userTable.Columns.Add("password")
            userTable.Columns.Add("email")
            userTable.Columns.Add("type")

            dsuser.Tables.Add(userTable)
            rowindex = -1
        End If

        ' An unmatched name adds a new row. Positions 0 to 5 match the order of the columns name,
        ' first, last, password, email and type.
        If rowindex = -1 Then
            userRow = dsuser.Tables("user").NewRow
            userRow(0) = username
            userRow(1) = firstname
            userRow(2) = lastname
            userRow(3) = password
            userRow(5) = usertype
            userRow(4) = email
            dsuser.Tables("user").Rows.Add(userRow)
            dsuser.Tables("user").AcceptChanges()
        Else
            ' The name is written back with the same value it was found by, so the key stays
            ' unchanged.
            dvuser(rowindex).Row.Item("name") = username
            dvuser(rowindex).Row.Item("first") = firstname
            dvuser(rowindex).Row.Item("last") = lastname
            dvuser(rowindex).Row.Item("password") = password
            dvuser(rowindex).Row.Item("type") = usertype
            dvuser(rowindex).Row.Item("email") = email
        End If
        dsuser.WriteXML(MapPath("data/users.xml"))
        dsuser.clear()
        BindGrid()

    End Sub
    ''' <summary>
    ''' Swaps the grid for the add panel.
    ''' </summary>
    Sub ImageButton1_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        UserGrid.Visible = False
        UserPanel.Visible = True
        lblHeader.Text = "Add user"
        Label5.Text = ""
    End Sub

    Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        UserGrid.Visible = True
        UserPanel.Visible = False
        lblHeader.Text = "Users"
        Label5.Text = " (to add a new user click on the icon)"
    End Sub

    Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' This goes through UpdateUser, so entering an existing name overwrites that user instead
        ' of adding a second one. The type here comes from the item's Text, while grid edits use
        ' its Value.
        UpdateUser(txtUser.Text, txtFirst.Text, txtLast.Text, txtPassword.Text, txtemail.Text, [type].SelectedItem.Text)
        UserGrid.Visible = True
        UserPanel.Visible = False
        lblHeader.Text = "Users"
        Label5.Text = " (to add a new user click on the icon)"
    End Sub

End Class
