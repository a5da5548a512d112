' Stand-in for the outside FredCK.FCKeditorV2 FCKeditor control: a textarea that holds Value,
' encoded, and reads the posted text back into Value.
Public Class FCKeditor
    Inherits Control
    Implements IPostBackDataHandler

    Public Property Value As String
        Get
            Return CStr(ViewState("Value"))
        End Get
        Set(ByVal value As String)
            ViewState("Value") = value
        End Set
    End Property

    Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
        writer.AddAttribute(HtmlTextWriterAttribute.Id, ClientID)
        writer.RenderBeginTag(HtmlTextWriterTag.Textarea)
        writer.Write(Web.HttpUtility.HtmlEncode(Value))
        writer.RenderEndTag()
    End Sub

    Public Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As Collections.Specialized.NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
        Value = postCollection(postDataKey)
        Return False
    End Function

    Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
    End Sub
End Class
