<%@ Page Inherits="ValdeVex.ShowDetails" %>
<html>
<head><title>News</title></head>
<body id="bodytag" runat="server">
<form id="form1" runat="server">
  <asp:PlaceHolder id="PH1" runat="server">
    <h2><asp:Label id="newstitle" runat="server" /></h2>
    <p><asp:Label id="fromdate" runat="server" /></p>
    <div id="newscontent" runat="server"></div>
    <p><asp:Label id="newssource" runat="server" /></p>
    <asp:ImageButton id="ImageButton1" ImageUrl="images/print.gif" AlternateText="Print" CausesValidation="false" runat="server" />
    <asp:ImageButton id="ImageButton2" ImageUrl="images/email.gif" AlternateText="E-mail to a friend" CausesValidation="false" OnClick="ImageButton2_Click" runat="server" />
  </asp:PlaceHolder>
  <asp:Panel id="Panel1" Visible="false" runat="server">
    <p>To: <asp:TextBox id="TextBox1" runat="server" />
      <asp:RequiredFieldValidator id="to_required" ControlToValidate="TextBox1" ErrorMessage="Please enter an address." runat="server" /></p>
    <p>From: <asp:TextBox id="TextBox2" runat="server" />
      <asp:RequiredFieldValidator id="from_required" ControlToValidate="TextBox2" ErrorMessage="Please enter your address." runat="server" /></p>
    <asp:Button id="Button1" Text="Send" OnClick="Button1_Click" runat="server" />
    <asp:Button id="Button2" Text="Back" CausesValidation="false" OnClick="Button2_Click" runat="server" />
  </asp:Panel>
</form>
</body>
</html>
