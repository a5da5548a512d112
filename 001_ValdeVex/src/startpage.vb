Imports eWorld.UI
Imports System.Web.Security
Public Class StartPage
    Inherits System.Web.UI.Page

    Public Sub Page_Load(Sender As Object, E As EventArgs)
		' Runs on every request, postbacks included, so the register button's visibility always
		' follows the current file.
		GetSettings()
    End Sub

    Sub checkUser(sender As Object, e As EventArgs)

		Dim DS as DataSet = New DataSet
		DS.ReadXml(MapPath("data/users.xml"))
		Dim DV as new DataView(DS.Tables("user"))
		' DataView.Find searches only the sort column, so sorting by "name" is required; Find
		' returns the row's position in this sorted view, or -1 if absent.
		DV.Sort = "name"
		dim idx as Integer = DV.Find(txtName.Text)
		If idx = -1 Then
			ErrorCode.Text = "User name doesn't exist, please try again."
		Else
			' Passwords are compared as exact, case-sensitive strings.
			If DV(idx)("password").ToString = txtPassword.Text Then
				FormsAuthentication.RedirectFromLoginPage(txtName.Text,False)
				Session("User_Type") = DV(idx)("type").ToString
				Session("user") = DV(idx)("name").ToString
				Response.Redirect("index.aspx")
			Else
				ErrorCode.Text = "Wrong password, please try again."
			End if
		End if
    End Sub

    Sub ClearForm(sender As Object, e As EventArgs)
        txtName.Text = ""
        txtPassword.Text = ""
        ErrorCode.Text = ""
    End Sub
    
    Sub regUser(sender As Object, e As EventArgs)
        Response.Redirect("reguser.aspx")
    End Sub

	Sub GetSettings()
		Dim DS as DataSet = New DataSet
		DS.ReadXml(MapPath("data/config.xml"))
		Dim DV as new DataView(DS.Tables("main"))
		' CBool parses "True"/"False"; any other stored text throws here.
		Button3.Visible = CBool(DV(0)("register"))
	End Sub

End Class
