<%@ Page Inherits="ValdeVex.NewsDetails" ValidateRequest="false" %>
<%@ Register TagPrefix="ew" Namespace="eWorld.UI" Assembly="eWorld.UI" %>
<%@ Register TagPrefix="FCKeditorV2" Namespace="FredCK.FCKeditorV2" Assembly="FredCK.FCKeditorV2" %>
<html>
<head>
<title>News item</title>
<script type="text/javascript">
function showPreview(id) {
  window.open('showdetails.aspx?id=' + id, '_blank');
}
</script>
</head>
<body>
<form id="form1" runat="server">
  <p><a href="index.aspx">Menu</a> | <a href="news_frame.aspx">News</a></p>
  <asp:TextBox id="news_id" style="display:none" runat="server" />
  <p>Title: <asp:TextBox id="news_titel" runat="server" />
    <asp:RequiredFieldValidator id="titel_required" ControlToValidate="news_titel" ErrorMessage="Please enter a title." runat="server" /></p>
  <p>Summary: <asp:TextBox id="news_sum" TextMode="MultiLine" runat="server" /></p>
  <p>Content: <FCKeditorV2:FCKeditor id="FCKeditor1" runat="server" /></p>
  <p>From: <ew:CalendarPopup id="from" runat="server" /> To: <ew:CalendarPopup id="todate" runat="server" /></p>
  <p>Source: <asp:TextBox id="news_source" runat="server" /></p>
  <p>Zone: <asp:DropDownList id="show_zones" runat="server" /></p>
  <p>
    <asp:Button id="save" Text="Save" OnClick="SaveNews" runat="server" />
    <asp:Button id="addnew" Text="New" OnClick="AddNew" CausesValidation="false" runat="server" />
    <asp:Button id="btndelete" Text="Delete" OnClick="btndelete_Click" CausesValidation="false" runat="server" />
    <asp:Button id="btnpreview" Text="Preview" OnClick="ShowPreview" CausesValidation="false" runat="server" />
  </p>
</form>
</body>
</html>
