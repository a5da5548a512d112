''' <summary>
''' Loads the site settings from the first row of the "main" table in data/config.xml into the form
''' on first load, and writes the edited values back on save. The registration flag is stored as the
''' text "True" or "False" and shown as list index 0 or 1; any other stored text leaves the list
''' selection unchanged. Saving re-reads the file, replaces only these five fields, then rewrites
''' the whole file.
''' </summary>
Public Class Config
	Inherits System.Web.UI.Page

	Public Sub Page_Load(Sender As Object, E As EventArgs)
		If Not Page.IsPostBack Then
			GetSettings()
		End If
	End Sub

	Sub GetSettings()
		Dim DS As DataSet = New DataSet
		DS.ReadXml(MapPath("data/config.xml"))
		Dim DV as new DataView(DS.Tables("main"))
		Dim sregister As String = DV(0)("register").ToString
		If sregister = "False" Then
			allow_registration.SelectedIndex = 1
		ElseIf sregister = "True" Then
			allow_registration.SelectedIndex = 0
		End If
		smtpserver.Text = DV(0)("smtpserver").ToString
		rsstitle.Text = DV(0)("rsstitle").ToString
		rssdesc.Text = DV(0)("rssdesc").ToString
		rsscopy.Text = DV(0)("rsscopy").ToString
	End Sub

	Sub SaveSettings(sender As Object, e As EventArgs)
		If Page.IsValid then
			Dim DS As DataSet = New DataSet
			DS.ReadXml(MapPath("data/config.xml"))
			Select Case allow_registration.SelectedIndex
			Case 1
				DS.Tables("main").Rows(0)("register") = "False"
			Case 0
				DS.Tables("main").Rows(0)("register") = "True"
			End Select
			DS.Tables("main").Rows(0)("smtpserver") = smtpserver.Text
			DS.Tables("main").Rows(0)("rsstitle") = rsstitle.Text
			DS.Tables("main").Rows(0)("rssdesc") = rssdesc.Text
			DS.Tables("main").Rows(0)("rsscopy") = rsscopy.Text
			DS.WriteXml(MapPath("data/config.xml"))
		end if
	End Sub
End Class
