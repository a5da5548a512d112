Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Shows the title of one news item for confirmation and removes that item from data/news.xml when
''' confirmed.
''' </summary>
Public Class NewsDelete

  Inherits System.Web.UI.Page


  Protected WithEvents btnDelete As Button
  Protected WithEvents btnCancel As Button
  Protected WithEvents news_titel As Label
  Protected WithEvents news_id As TextBox
  Dim dsDetails As New DataSet()
  Dim rowIndex As Integer
  Dim newsid As Integer
  Dim dvDetails As DataView

  Public Sub Page_Load(ByVal Sender As Object, ByVal E As EventArgs)
    If Not Page.IsPostBack Then

      ' The id is kept in the news_id text box because class fields are rebuilt on every request,
      ' and DeleteNews reads the id back from that box on postback.
      news_id.Text = Request.QueryString("id").ToString()
      newsid = CType(Request.QueryString("id"), Integer)
      dsDetails.ReadXml(MapPath("data/news.xml"))
      dvDetails = New DataView(dsDetails.Tables("newsitem"))
      dvDetails.Sort = "newsid"
      ' Find needs the Sort set just above, and it returns -1 when no row has this id; in that
      ' case the title label stays empty.
      rowIndex = dvDetails.Find(newsid)
      If rowIndex <> -1 Then news_titel.Text = dvDetails(rowIndex)("newstitle").ToString()
    End If
  End Sub

  Public Sub DeleteNews(ByVal Sender As Object, ByVal E As EventArgs)
    ' The file is read again here rather than reused from Page_Load, because the data set loaded
    ' there does not survive into the postback.
    dsDetails.ReadXml(MapPath("data/news.xml"))
    dvDetails = New DataView(dsDetails.Tables("newsitem"))
    dvDetails.Sort = "newsid"
    newsid = CType(news_id.Text, Integer)
    rowIndex = dvDetails.Find(newsid)
    If rowIndex <> -1 Then dvDetails(rowIndex).Delete()
    ' The file is rewritten and the user redirected even when no row matched.
    dsDetails.WriteXml(MapPath("data/news.xml"))
    Response.Redirect("news_frame.aspx")

  End Sub

  Public Sub GetBack(ByVal Sender As Object, ByVal E As EventArgs)
    Response.Redirect("news_frame.aspx")
  End Sub

End Class
