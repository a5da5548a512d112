Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Xml
Public Class RSSNews
	Inherits System.Web.UI.Page
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Dim zone As Integer
	' A missing zone parameter converts to 0, meaning every zone; non-numeric text makes CInt
	' throw.
	zone = CInt(Request.QueryString("zone"))
	Dim serverPath, fullQualAppPath As String
	serverPath = "http://" & Request.ServerVariables.Item("SERVER_NAME")
	if Request.ServerVariables.Item("SERVER_PORT")<> "80" Then
		   serverPath = serverPath + ":" & Request.ServerVariables.Item("SERVER_PORT")
		End if
        fullQualAppPath = serverPath & Request.ApplicationPath 
	'Get  RSS Info
	Dim dsConfig As new DataSet()
	dsConfig.ReadXml(MapPath("data/config.xml"))
	Dim dvRSS As DataView
	dvRSS = new DataView(dsConfig.Tables("main"))
	' Clearing the buffer and setting the XML content type ensures the response holds only the
	' feed written below.
	Response.Clear()
    Response.ContentType = "text/xml"
	  Dim xtw As New XmlTextWriter(Response.OutputStream, System.Text.Encoding.UTF8)
        xtw.WriteStartDocument()
        xtw.WriteStartElement("rss")
        xtw.WriteAttributeString("version", "2.0")
        xtw.WriteStartElement("channel")
        xtw.WriteElementString("title", dvRSS(0)("rsstitle").ToString())
        xtw.WriteElementString("link", fullQualAppPath & "/rssnews.aspx")
        xtw.WriteElementString("description", dvRSS(0)("rssdesc").ToString())
		  xtw.WriteElementString("copyright", "(c) " & Date.Now.ToString("yyyy") & ", " & dvRSS(0)("rsscopy").ToString() & ". All rights reserved.")
        xtw.WriteElementString("generator", "Norrevel EZNews")
        ' RSS ttl is in minutes, so readers may cache the feed for five minutes.
        xtw.WriteElementString("ttl", "5")
		     'GEt news info
		Dim dsNews As new DataSet()
		Dim dvNews As DataView
		dsNews.ReadXml(MapPath("data/news.xml"))
		If dsNews.Tables.Count > 0 Then
			dvNews=New DataView(dsNews.Tables("newsitem"))
		End If
		If Not dvNews Is Nothing Then
		' Keeps items whose datefrom/dateto window covers today, with today inserted as a quoted
		' short date string.
		dvNews.RowFilter="datefrom <= '"&DateTime.Now.ToShortDateString()&"' And dateto >='"&DateTime.Now.ToShortDateString()&"'"
		If zone<>0 Then
			 ' A nonzero zone replaces the filter with one that also matches the zone, e.g. zone 3
			 ' gives "zone=3 and datefrom <= ...".
			 dvNews.RowFilter="zone="&zone &" and datefrom <= '"&DateTime.Now.ToShortDateString()&"' And dateto >='"&DateTime.Now.ToShortDateString()&"'"
		End If
		End If
		If dsNews.Tables.Count>0 Then
		For Each r As DataRowView In dvNews
            xtw.WriteStartElement("item")
           xtw.WriteElementString("title", CType(r("newstitle"), String))
           xtw.WriteElementString("description", CType(r("newssum"), String))
		   ' Item links carry only the news id, so the details page falls back to its default zone
		   ' 1 for styling.
		   xtw.WriteElementString("link", CType(fullQualAppPath & "/showdetails.aspx?id=" & r("newsid"), String))
           ' pubDate is the item's datefrom value as text.
           xtw.WriteElementString("pubDate", CType(r("datefrom"), String))
            xtw.WriteEndElement()
		Next
		End If
		' Closes channel, then rss, before the document end flushes the writer.
		xtw.WriteEndElement()
        xtw.WriteEndElement()
        xtw.WriteEndDocument()
        xtw.Flush()
        xtw.Close()
        ' Ends the request so no page markup follows the XML.
        Response.End()
	End Sub
	
End Class
