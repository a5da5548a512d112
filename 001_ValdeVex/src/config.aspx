<%@ Page Inherits="ValdeVex.Config" %>
<html>
<head><title>Site settings</title></head>
<body>
<form id="form1" runat="server">
  <p><a href="index.aspx">Menu</a></p>
  <p>Allow users to register: <asp:RadioButtonList id="allow_registration" RepeatDirection="Horizontal" runat="server">
    <asp:ListItem>Yes</asp:ListItem><asp:ListItem>No</asp:ListItem></asp:RadioButtonList></p>
  <p>SMTP server: <asp:TextBox id="smtpserver" runat="server" /></p>
  <p>RSS title: <asp:TextBox id="rsstitle" runat="server" /></p>
  <p>RSS description: <asp:TextBox id="rssdesc" runat="server" /></p>
  <p>RSS copyright: <asp:TextBox id="rsscopy" runat="server" /></p>
  <p><asp:Button id="save" Text="Save" OnClick="SaveSettings" runat="server" /></p>
</form>
</body>
</html>
