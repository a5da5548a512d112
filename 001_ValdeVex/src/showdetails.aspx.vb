Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Public Class ShowDetails
	Inherits System.Web.UI.Page
	Protected WithEvents ImageButton1 As System.Web.UI.WebControls.ImageButton
	Protected WithEvents ImageButton2 As System.Web.UI.WebControls.ImageButton
	Protected WithEvents fromdate As System.Web.UI.WebControls.Label
	Protected WithEvents newstitle As System.Web.UI.WebControls.Label
	Protected WithEvents newssource As System.Web.UI.WebControls.Label
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents Label3 As System.Web.UI.WebControls.Label
    Protected WithEvents ErrorLabel As System.Web.UI.WebControls.Label
Protected WithEvents PH1 As System.Web.UI.WebControls.PlaceHolder
protected WithEvents Panel1 As System.Web.UI.WebControls.Panel
Protected WithEvents TextBox1 As System.Web.UI.WebControls.TextBox
Protected WithEvents TextBox2 As System.Web.UI.WebControls.TextBox
Protected WithEvents TextBox3 As System.Web.UI.WebControls.TextBox
Protected WithEvents Button1 As System.Web.UI.WebControls.Button
	Protected WithEvents Button2 As System.Web.UI.WebControls.Button
	Protected WithEvents newscontent As System.Web.UI.HtmlControls.HtmlGenericControl
	Protected WithEvents bodytag As System.Web.UI.HtmlControls.HtmlGenericControl
	Protected WithEvents title As System.Web.UI.HtmlControls.HtmlGenericControl
	Protected WithEvents source As System.Web.UI.HtmlControls.HtmlGenericControl
	Private dsSettings As DataSet = New DataSet
	Private dsDetails As DataSet = New DataSet
	Private dsConfig As DataSet = New DataSet
	''' <summary>
	''' Reused: GetSettings stores the settings row here, then Page_Load overwrites it with the news
	''' row index.
	''' </summary>
	Private rowIndex As Integer
	Private newsid As Integer
	Private zone As Integer
	Private dvDetails As DataView
	''' <summary>
	''' Style and option values come from GetSettings or setDefault and are applied to the labels in
	''' Page_Load.
	''' </summary>
	Private fontsize, showdates, allowemail As Integer
	Private bgcolor, fgcolor, fontname, smtpServer As String
	Private bold, italic As Boolean

	Public Sub Page_Load(Sender As Object, E As EventArgs)
		' A missing or 0 zone falls back to 1, which selects which settings row styles the
		' article.
		zone = CInt(Request.QueryString("zone"))
		If zone = 0 Then
			zone = 1
		End If
		newsid = CInt(Request.QueryString("id"))
		' Settings must load before the style assignments below read fontname, fontsize and the
		' other fields.
		GetSettings()
		dsDetails.ReadXml(MapPath("data/news.xml"))
		dvDetails = new DataView(dsDetails.Tables("newsitem"))
		dvDetails.Sort="newsid"
		' Find needs the newsid sort above; -1 means the id is absent, which leaves an empty title
		' and today's date.
		rowIndex=dvDetails.Find(newsid)
		If rowIndex = -1 Then
			newstitle.Text=""
				fromdate.Text =String.Format("{0:d}", DateTime.Now)
				newssource.Text=""
		Else
			newstitle.Font.Name =fontname
				' The integer size is turned into text so FontUnit.Parse can read it.
				newstitle.Font.Size =FontUnit.Parse(CStr(fontsize))
				newstitle.ForeColor =System.Drawing.Color.FromName(fgcolor)
				newstitle.Font.Bold =bold
				newstitle.Font.Italic =italic
				newstitle.Text = dvDetails(rowIndex)("newstitle").ToString()
				' A showdates value of 0 means dates are shown; any other value hides the date
				' label.
				If showdates=0 Then
					fromdate.Font.Name =fontname
		fromdate.Font.Size =FontUnit.Parse(CStr(fontsize))
		fromdate.ForeColor =System.Drawing.Color.FromName(fgcolor)
		fromdate.Font.Bold =bold
		fromdate.Font.Italic =italic
				' "{0:d}" renders the short date for the current culture, followed by a
				' non-breaking space.
				fromdate.Text=String.Format("{0:d}",dvDetails(rowIndex)("datefrom"))&"&nbsp;"
				fromdate.visible =True
				Else
					fromdate.visible =False
				End If
				' InnerHtml inserts the stored content as markup, so HTML in the item renders.
				newscontent.InnerHtml =dvDetails(rowIndex)("newscontent").ToString()
				newssource.Text="[Source: "&dvDetails(rowIndex)("newssource").ToString()&"]"
				' As with showdates, 0 enables the email button.
				If allowemail = 0 Then
					ImageButton2.Visible  = True
				Else
					ImageButton2.Visible =False
				End If
		End If
		' The print button runs the browser's print dialog on the client.
		ImageButton1.Attributes("onClick")="javascript:window.print();"
	End Sub

	Public Sub GetSettings()
		dsSettings.ReadXml(MapPath("data/settings.xml"))
		Dim dvSettings As DataView
		dvSettings = new DataView(dsSettings.Tables("zone"))
		' An empty settings table and a zone not found both end in the default style.
		If dvSettings.Count = 0 Then
			rowIndex = -1
			setDefault()
		Else
		dvSettings.Sort="id"
        rowIndex=dvSettings.Find(zone)
		End If
     If rowIndex=-1 Then
				setDefault()
		Else
				 ' Column values are converted with CInt/CBool, so a missing or non-numeric value
				 ' throws here.
				 showdates=CInt(dvSettings(rowIndex)("dshow-date"))
				bgcolor=dvSettings(rowIndex)("dbgcolor").ToString()
				fontname=dvSettings(rowIndex)("dfont").ToString()
				fontsize=CInt(dvSettings(rowIndex)("dfont-size"))
				bold=CBool(dvSettings(rowIndex)("dbold"))
                italic = CBool(dvSettings(rowIndex)("ditalic"))
                fgcolor = dvSettings(rowIndex)("dfgcolor").ToString()
				bodytag.Attributes.Add("bgcolor",bgcolor)
				allowemail =CInt(dvSettings(rowIndex)("allowemail"))
		End If
		'GetConfig
		dsConfig.ReadXml(MapPath("data/config.xml"))
		Dim dvConfig as dataview
		dvConfig =New dataview(dsConfig.Tables("main"))
		' The SMTP server is taken from the first row of the config "main" table for use by
		' Button1_Click.
		smtpServer =dvconfig(0)("smtpserver").ToString()
	End Sub

	''' <summary>
	''' The zero values follow the same convention as the settings file: dates shown and email
	''' allowed.
	''' </summary>
	Public Sub setDefault()
				showdates=0
				bgcolor="#FFFFFF"
				fontname="Tahoma"
				fontsize=10
				fgcolor="#000000"
				bold=false
				italic=false
				bodytag.Attributes.Add("bgcolor",bgcolor)
				allowemail=0
	End sub

	''' <summary>
	''' Swaps the article placeholder for the email form panel.
	''' </summary>
	Public Sub ImageButton2_Click(sender As Object, e As ImageClickEventArgs)
		Panel1.visible=True
        PH1.visible=False
	End Sub

Public Sub Button1_Click(sender As Object, e As EventArgs)
' Sending happens only when the page validators pass; TextBox2 is the sender, used in the subject,
' and TextBox1 is the recipient.
If Page.IsValid Then
Dim mail as new System.Web.Mail.MailMessage()
mail.From=TextBox2.Text
mail.To=TextBox1.Text
mail.Subject=textbox2.Text &" have sent you this news from Norrevel EZNews.Net"
mail.BodyFormat =System.Web.Mail.MailFormat.Html
' The body reuses the title, content and source that Page_Load refilled on this postback, since
' Page_Load runs on every request.
mail.Body = "If you can't see HTML content, please visit: "&Request.Url.toString &"<br><br>"&newstitle.Text &"<br><br>"&newscontent.InnerHtml &"<br><br>"& newssource.Text
' SmtpServer is a shared setting, set before each send.
System.Web.Mail.SmtpMail.SmtpServer=smtpServer
System.Web.Mail.SmtpMail.Send(mail)
Panel1.visible=True
PH1.visible=False
End If
End Sub

''' <summary>
''' Hides the email form and shows the article again.
''' </summary>
Public Sub Button2_Click(sender As Object, e As EventArgs)
Panel1.visible=False
PH1.visible=True
End Sub

Private Sub Page_Error(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Error
	End Sub
End Class
