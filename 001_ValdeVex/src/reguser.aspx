<%@ Page Inherits="ValdeVex.UserRegistration" %>
<html>
<head><title>Register</title></head>
<body>
<form id="form1" runat="server">
  <p>User name: <asp:TextBox id="txtUser" runat="server" /></p>
  <p>First name: <asp:TextBox id="txtFirst" runat="server" /></p>
  <p>Last name: <asp:TextBox id="txtLast" runat="server" /></p>
  <p>Password: <asp:TextBox id="txtPassword" TextMode="Password" runat="server" /></p>
  <p>E-mail: <asp:TextBox id="txtemail" runat="server" /></p>
  <p>
    <asp:Button id="Button1" Text="Register" OnClick="checkUser" runat="server" />
    <asp:Button id="Button2" Text="Cancel" OnClick="GoBack" runat="server" />
  </p>
  <p><asp:Label id="ErrorCode" runat="server" /></p>
</form>
</body>
</html>
