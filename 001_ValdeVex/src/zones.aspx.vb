Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data
Imports System.Data.SqlClient

Public Class Zones
    Inherits System.Web.UI.Page
    Protected WithEvents txtDesc As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtId As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblRegister As System.Web.UI.WebControls.Label
    Protected WithEvents lblTag As System.Web.UI.WebControls.Label
    Protected WithEvents Label3 As System.Web.UI.WebControls.Label
    Protected WithEvents cmbZones As System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' GetSettings, GetZone and SaveZone share this dataset within one request.
    ''' </summary>
    Dim dsZones As New DataSet
    Dim dvZones As DataView
    Dim rowIndex As Integer

    ''' <summary>
    ''' The list is filled and the selected zone loaded only on the first request. Later requests
    ''' keep their state and act through the event handlers.
    ''' </summary>
    Sub Page_Load(ByVal Sender As Object, ByVal E As EventArgs)
        If Not IsPostBack Then
            GetSettings()
            GetZone()
        End If
    End Sub

    Sub GetSettings()
        ' Clearing the list and the dataset first lets SaveZone call this again without doubling
        ' the entries.
        cmbZones.Items.Clear()
        dsZones.Clear()
        dsZones.ReadXml(MapPath("data/zones.xml"))

        If dsZones.Tables.Count <> 0 Then
            dvZones = New DataView(dsZones.Tables("zone"))
            ' Zones are listed by description, and each item's value is the zone id that GetZone
            ' looks up.
            dvZones.Sort = "description asc"
            cmbZones.DataSource = dvZones
            cmbZones.DataTextField = "description"
            cmbZones.DataValueField = "id"
            cmbZones.DataBind()
        End If
    End Sub

    Sub GetZone()
        dsZones.ReadXml(MapPath("data/zones.xml"))
        dvZones = New DataView(dsZones.Tables("zone"))
        If dvZones.Count > 0 Then
            ' Find needs the view sorted on the key it searches. It returns a position in the
            ' sorted view, or -1 when nothing matches.
            dvZones.Sort = "id"
            rowIndex = dvZones.Find(cmbZones.SelectedItem.Value)
            ' When no zone matches, the form is blanked.
            If rowIndex = -1 Then
                txtDesc.Text = ""
                lblTag.Text = ""
                lblRegister.Text = ""
            Else
                txtDesc.Text = dvZones(rowIndex).Item("description").ToString
                ' Shows the register directive and the control tag a page needs to embed this
                ' zone, encoded so they appear as text.
                lblRegister.Text = Server.HtmlEncode("<%@ Register TagPrefix='EZNews' TagName='News' Src='shownews.ascx' %>")
                lblTag.Text = Server.HtmlEncode("<EZNews:News zone='" + dvZones(rowIndex).Item("id").ToString + "' runat='server'/>")
                lblTag.Visible = True
                Label3.Visible = True
                txtId.Text = dvZones(rowIndex).Item("id").ToString

            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears the form. With txtId empty, the next SaveZone takes id 0 and goes to the insert path.
    ''' </summary>
    Sub CreateNew(ByVal sender As Object, ByVal e As EventArgs)
        lblTag.Text = ""
        lblTag.Visible = False
        Label3.Visible = False
        txtId.Text = ""
        lblRegister.Text = ""
        txtDesc.Text = ""
    End Sub

    Sub SaveZone(ByVal Sender As Object, ByVal E As EventArgs)
        If Page.IsValid = True Then
            Dim id As Integer
            rowIndex = -1
            ' An empty id becomes 0, which leads to an insert unless some zone has id 0.
            If txtId.Text <> "" Then
                id = CInt(txtId.Text)
            Else
                id = 0
            End If
            dsZones.Clear()
            dsZones.ReadXml(MapPath("data/zones.xml"))
            dvZones = New DataView(dsZones.Tables("zone"))
            If dvZones.Count > 0 Then
                dvZones.Sort = "id"
                rowIndex = dvZones.Find(id)
                ' Find gives a position in the id-sorted view, which can differ from the table
                ' order. It is turned into the table's own row index for the update below.
                If rowIndex <> -1 Then rowIndex = dsZones.Tables("zone").Rows.IndexOf(dvZones(rowIndex).Row)
            Else
                ' When there are no rows, a zone table is added with columns id and description,
                ' in the order that the positional writes below depend on.
                Dim zoneTable As New DataTable("zone")
                zoneTable.Columns.Add("id")
                zoneTable.Columns.Add("description")
                dsZones.Tables.Add(zoneTable)
                rowIndex = -1
            End If
            If rowIndex = -1 Then
                Dim newId As Integer
                If dvZones.Count > 0 Then
                    newId = 1
                    ' The new id is one more than the largest existing id. For example, ids 1, 4
                    ' and 2 give 5, so gaps are not reused.
                    For Each zoneRow As DataRowView In dvZones
                        If CInt(zoneRow.Item("id")) >= newId Then newId = CInt(zoneRow.Item("id")) + 1
                    Next
                Else
                    newId = 1
                End If
                Dim newZone As DataRow = dsZones.Tables("zone").NewRow()
                newZone(0) = newId
                newZone(1) = txtDesc.Text
                ' A missing session value equals an empty string in VB, so it also abandons the
                ' session. Response.Redirect ends the request before the row is added.
                If Session("user") = "" Then
                    Session.Abandon()
                    Response.Redirect("timeout.aspx")
                End If
                dsZones.Tables("zone").Rows.Add(newZone)
                dsZones.Tables("zone").AcceptChanges()
            Else
                dsZones.Tables("zone").Rows(rowIndex).Item("description") = txtDesc.Text
            End If
            ' Writes the whole dataset back to zones.xml. It then rebuilds the list and reloads
            ' the form from whichever item the rebound list selects.
            dsZones.WriteXml(MapPath("data/zones.xml"))
            GetSettings()
            GetZone()
        End If
    End Sub

    ''' <summary>
    ''' Handles a new dropdown choice by loading that zone into the form.
    ''' </summary>
    Sub SetSelected(ByVal sender As Object, ByVal e As EventArgs)
        GetZone()
    End Sub
End Class
