<%@ Page Inherits="ValdeVex.NewsUsers" %>
<html>
<head><title>Users</title></head>
<body>
<form id="form1" runat="server">
  <p><a href="index.aspx">Menu</a></p>
  <h3><asp:Label id="lblHeader" runat="server" /><asp:Label id="Label5" Text=" (to add a new user click on the icon)" runat="server" />
    <asp:ImageButton id="ImageButton1" ImageUrl="images/adduser.gif" AlternateText="Add user" OnClick="ImageButton1_Click" runat="server" /></h3>
  <asp:DataGrid id="UserGrid" AutoGenerateColumns="false" OnItemDataBound="UserGrid_ItemDataBound"
      OnEditCommand="UserGrid_EditCommand" OnCancelCommand="UserGrid_CancelCommand"
      OnUpdateCommand="UserGrid_UpdateCommand" OnDeleteCommand="UserGrid_DeleteCommand" runat="server">
    <Columns>
      <asp:BoundColumn HeaderText="User name" DataField="name" ReadOnly="true" />
      <asp:BoundColumn HeaderText="First name" DataField="first" />
      <asp:BoundColumn HeaderText="Last name" DataField="last" />
      <asp:BoundColumn HeaderText="E-mail" DataField="email" />
      <asp:BoundColumn HeaderText="Password" DataField="password" />
      <asp:TemplateColumn>
        <ItemTemplate><asp:LinkButton id="cmdDel" CommandName="Delete" Text="Delete" runat="server" /></ItemTemplate>
      </asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Type">
        <ItemTemplate><asp:Label id="lbltype" Text='<%# Eval("type") %>' runat="server" /></ItemTemplate>
        <EditItemTemplate>
          <asp:DropDownList id="cmbtype" runat="server"><asp:ListItem>Administrator</asp:ListItem><asp:ListItem>Moderator</asp:ListItem></asp:DropDownList>
        </EditItemTemplate>
      </asp:TemplateColumn>
      <asp:EditCommandColumn EditText="Edit" UpdateText="Update" CancelText="Cancel" />
    </Columns>
  </asp:DataGrid>
  <asp:Panel id="UserPanel" Visible="false" runat="server">
    <p>User name: <asp:TextBox id="txtUser" runat="server" /></p>
    <p>First name: <asp:TextBox id="txtFirst" runat="server" /></p>
    <p>Last name: <asp:TextBox id="txtLast" runat="server" /></p>
    <p>Password: <asp:TextBox id="txtPassword" runat="server" /></p>
    <p>E-mail: <asp:TextBox id="txtemail" runat="server" /></p>
    <p>Type: <asp:DropDownList id="type" runat="server"><asp:ListItem>Administrator</asp:ListItem><asp:ListItem>Moderator</asp:ListItem></asp:DropDownList></p>
    <asp:Button id="Button1" Text="Save" OnClick="Button1_Click" runat="server" />
    <asp:Button id="Button2" Text="Cancel" OnClick="Button2_Click" runat="server" />
  </asp:Panel>
</form>
</body>
</html>
