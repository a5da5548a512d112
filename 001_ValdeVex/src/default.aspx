<%@ Page Inherits="ValdeVex.StartPage" %>
<html>
<head><title>Log in</title></head>
<body>
<form id="form1" runat="server">
  <p>User name: <asp:TextBox id="txtName" runat="server" /></p>
  <p>Password: <asp:TextBox id="txtPassword" TextMode="Password" runat="server" /></p>
  <p>
    <asp:Button id="Button1" Text="Log in" OnClick="checkUser" runat="server" />
    <asp:Button id="Button2" Text="Clear" OnClick="ClearForm" runat="server" />
    <asp:Button id="Button3" Text="Register" OnClick="regUser" runat="server" />
  </p>
  <p><asp:Label id="ErrorCode" runat="server" /></p>
</form>
</body>
</html>
