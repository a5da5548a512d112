Imports System.Data
Public Class Rss
    Inherits System.Web.UI.Page
  Protected WithEvents Label3 As System.Web.UI.WebControls.Label
    Protected WithEvents LblCode As System.Web.UI.WebControls.Label
    Protected WithEvents cmbZones As System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' Kept at page level so GetSettings and GetZone both read zones.xml into the same DataSet.
    ''' </summary>
    Private dsZones As New DataSet
Private dvZones As DataView
Private rowIndex As Integer
Public Sub Page_Load(ByVal Sender As Object, ByVal E As EventArgs)
        ' Filling the list and building the links happens only on the first request; later changes
        ' of selection go through SetSelected.
        If Not IsPostBack Then
            GetSettings()
            GetZone()
        End If
    End Sub

    Public Sub GetSettings()
        cmbZones.Items.Clear()
        ' Empties earlier rows so a repeat call does not append the file's zones a second time.
        dsZones.Clear()
        dsZones.ReadXml(MapPath("data/zones.xml"))
		If dsZones.Tables.Count<> 0 Then
        dvZones = new DataView(dsZones.Tables("zone"))
        ' Items are listed alphabetically by description, while each item's value is the zone id
        ' used in the links.
        dvZones.Sort = "description asc"
        cmbZones.DataSource = dvZones
        cmbZones.DataTextField = "description"
        cmbZones.DataValueField = "id"
        cmbZones.DataBind()
		End If
    End Sub

Public Sub GetZone()
	Dim serverPath, fullQualAppPath As String
	serverPath = "http://" & Request.ServerVariables.Item("SERVER_NAME")
    ' The port is appended only when it is not 80, so port 8080 gives SERVER_NAME:8080, and the
    ' application path follows.
    if Request.ServerVariables.Item("SERVER_PORT")<>"80" Then
       serverPath = serverPath & ":" & Request.ServerVariables.Item("SERVER_PORT")
	End if
    fullQualAppPath = serverPath & Request.ApplicationPath 
	dsZones.ReadXml(MapPath("data/zones.xml"))
        dvZones = new DataView(dsZones.Tables("zone"))
        If dvZones.Count>0 Then
            ' Find searches the sort key, so sorting by id is needed before looking up the
            ' selected value; -1 means no zone row matched it.
            dvZones.Sort="id"
            rowIndex=dvZones.Find(cmbZones.SelectedItem.Value)
		LblCode.Text ="<br><font class='txt_news'> All zones: "& fullQualAppPath & "/rssnews.aspx </font><br>"
            If rowIndex<>-1 Then
                LblCode.Text = LblCode.Text & "<br><font class='txt_news'> Zone " & cmbZones.SelectedItem.Text & ": " & fullQualAppPath & "/rssnews.aspx?zone="&cmbZones.SelectedItem.Value &"</font>"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the link text for whatever zone is selected now.
    ''' </summary>
    Public Sub SetSelected(sender as Object, e As EventArgs)
        GetZone()
    End Sub

End Class
