<%@ Page Inherits="ValdeVex.Zones" %>
<html>
<head><title>Zones</title></head>
<body>
<form id="form1" runat="server">
  <p><a href="index.aspx">Menu</a></p>
  <p>Zone: <asp:DropDownList id="cmbZones" AutoPostBack="true" OnSelectedIndexChanged="SetSelected" runat="server" />
    <asp:Button id="btnNew" Text="New zone" OnClick="CreateNew" CausesValidation="false" runat="server" /></p>
  <asp:TextBox id="txtId" style="display:none" runat="server" />
  <p>Description: <asp:TextBox id="txtDesc" runat="server" />
    <asp:RequiredFieldValidator id="desc_required" ControlToValidate="txtDesc" ErrorMessage="Please enter a description." runat="server" /></p>
  <p><asp:Button id="btnSave" Text="Save" OnClick="SaveZone" runat="server" /></p>
  <p><asp:Label id="Label3" Text="Put these lines in a page of your site to show this zone's news:" runat="server" /></p>
  <pre><asp:Label id="lblRegister" runat="server" />
<asp:Label id="lblTag" runat="server" /></pre>
</form>
</body>
</html>
