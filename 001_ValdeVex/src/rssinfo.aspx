<%@ Page Inherits="ValdeVex.Rss" %>
<html>
<head><title>RSS feeds</title></head>
<body>
<form id="form1" runat="server">
  <p><a href="index.aspx">Menu</a></p>
  <p>Zone: <asp:DropDownList id="cmbZones" AutoPostBack="true" OnSelectedIndexChanged="SetSelected" runat="server" /></p>
  <p><asp:Label id="Label3" Text="Feed addresses:" runat="server" /></p>
  <asp:Label id="LblCode" runat="server" />
</form>
</body>
</html>
