Option Strict Off  'Not On
Option Explicit On

Imports System.Data
Imports System.Web
Imports System.Web.UI

Public Class UserRegistration : Inherits Page
    Dim dsuser As New DataSet
    Protected dvuser As DataView
    Dim rowindex As Integer
    Dim userTable As DataTable
    Dim starttype As String

    Public Sub Page_Load()
        If Not IsPostBack Then

        End If
    End Sub

    Public Sub GoBack(ByVal sender As Object, ByVal e As EventArgs)
        Response.Redirect("default.aspx")
    End Sub

    ''' <summary>
    ''' Loads users.xml afresh and sorts the view on the name column so Find can look up the typed
    ''' user name; Find returns -1 only when no row matches, and only then is the new user saved.
    ''' </summary>
    Public Sub checkUser(ByVal sender As Object, ByVal e As EventArgs)
        Dim ds As New DataSet
        ds.ReadXml(MapPath("data/users.xml"))
        Dim mydv As New DataView(ds.Tables("user"))
        mydv.Sort = "name"
        Dim i As Integer = mydv.Find(txtUser.Text)
        If i > -1 Then
            ErrorCode.Text = "User name already exists, please try another."
        Else
            SaveUser()
        End If

    End Sub

    ''' <summary>
    ''' Reloads users.xml into the page's dataset, appends one row and writes the whole file back.
    ''' </summary>
    Public Sub SaveUser()
        dsuser.ReadXml(MapPath("data/users.xml"))
        Dim drowInlog As DataRow
        drowInlog = dsuser.Tables("user").NewRow
        ' Columns are addressed by position, so the element order in users.xml decides which field
        ' each value lands in.
        drowInlog(0) = txtUser.Text
        drowInlog(1) = txtFirst.Text
        drowInlog(2) = txtLast.Text
        drowInlog(3) = txtPassword.Text
        drowInlog(5) = "Moderator"

        drowInlog(4) = txtemail.Text

        dsuser.Tables("user").Rows.Add(drowInlog)
        dsuser.Tables("user").AcceptChanges()
        dsuser.WriteXML(MapPath("data/users.xml"))
        ' Emptying dsuser stops a later ReadXml in the same request from appending to rows already
        ' loaded.
        dsuser.clear()
        ErrorCode.Text = "User created successfully, please press Back to login!"
        Button2.Text = "Back"
        ' Hiding Button1 after a successful save stops the same form from being submitted again.
        Button1.Visible = False
    End Sub
End Class
