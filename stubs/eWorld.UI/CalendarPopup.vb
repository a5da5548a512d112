' Stand-in for the outside eWorld.UI CalendarPopup control: a text box that holds SelectedDate
' as a short date and reads the posted text back into SelectedDate. VisibleDate is only kept.
Public Class CalendarPopup
    Inherits Control
    Implements IPostBackDataHandler

    Public Property SelectedDate As Date
        Get
            If ViewState("SelectedDate") Is Nothing Then Return Date.Today
            Return CDate(ViewState("SelectedDate"))
        End Get
        Set(ByVal value As Date)
            ViewState("SelectedDate") = value
        End Set
    End Property

    Public Property VisibleDate As Date
        Get
            If ViewState("VisibleDate") Is Nothing Then Return SelectedDate
            Return CDate(ViewState("VisibleDate"))
        End Get
        Set(ByVal value As Date)
            ViewState("VisibleDate") = value
        End Set
    End Property

    Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        writer.AddAttribute(HtmlTextWriterAttribute.Type, "text")
        writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
        writer.AddAttribute(HtmlTextWriterAttribute.Id, ClientID)
        writer.AddAttribute(HtmlTextWriterAttribute.Value, SelectedDate.ToShortDateString())
        writer.RenderBeginTag(HtmlTextWriterTag.Input)
        writer.RenderEndTag()
    End Sub

    Public Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As Collections.Specialized.NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
        Dim posted As Date
        If Date.TryParse(postCollection(postDataKey), posted) Then SelectedDate = posted
        Return False
    End Function

    Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
    End Sub
End Class
