<%@ Page Inherits="ValdeVex.NewsDelete" %>
<html>
<head><title>Delete news</title></head>
<body>
<form id="form1" runat="server">
  <p>Delete the news item "<asp:Label id="news_titel" runat="server" />"?</p>
  <asp:TextBox id="news_id" style="display:none" runat="server" />
  <asp:Button id="btnDelete" Text="Delete" OnClick="DeleteNews" runat="server" />
  <asp:Button id="btnCancel" Text="Cancel" OnClick="GetBack" runat="server" />
</form>
</body>
</html>
