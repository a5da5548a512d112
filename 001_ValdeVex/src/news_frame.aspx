<%@ Page Inherits="ValdeVex.NewsFrame" %>
<html>
<head><title>News</title></head>
<body>
<form id="form1" runat="server">
  <p><a href="index.aspx">Menu</a> | <a href="news_details.aspx">Add news</a></p>
  <p>
    Show:
    <asp:DropDownList id="show_only" AutoPostBack="true" OnSelectedIndexChanged="show_only_SelectedIndexChanged" runat="server">
      <asp:ListItem>All</asp:ListItem>
      <asp:ListItem>Active</asp:ListItem>
      <asp:ListItem>Old</asp:ListItem>
      <asp:ListItem>Coming</asp:ListItem>
    </asp:DropDownList>
    Zone:
    <asp:DropDownList id="show_zones" AutoPostBack="true" OnSelectedIndexChanged="show_only_SelectedIndexChanged" runat="server" />
    <asp:TextBox id="sort_order" style="display:none" runat="server" />
  </p>
  <asp:DataGrid id="newsgrid" AutoGenerateColumns="false" AllowSorting="true" OnSortCommand="NewsGrid_Sort"
      AllowPaging="true" PageSize="20" OnPageIndexChanged="NewsGrid_Page" runat="server">
    <Columns>
      <asp:TemplateColumn>
        <ItemTemplate><%# DisplayImage(Convert.ToDateTime(Eval("datefrom")), Convert.ToDateTime(Eval("dateto"))) %></ItemTemplate>
      </asp:TemplateColumn>
      <asp:HyperLinkColumn HeaderText="Title" SortExpression="newstitle" DataTextField="newstitle"
          DataNavigateUrlField="newsid" DataNavigateUrlFormatString="news_details.aspx?id={0}" />
      <asp:BoundColumn HeaderText="From" SortExpression="datefrom" DataField="datefrom" />
      <asp:BoundColumn HeaderText="To" SortExpression="dateto" DataField="dateto" />
      <asp:BoundColumn HeaderText="Zone" SortExpression="zone" DataField="zone" />
      <asp:BoundColumn HeaderText="User" SortExpression="user" DataField="user" />
      <asp:HyperLinkColumn Text="Delete" DataNavigateUrlField="newsid" DataNavigateUrlFormatString="news_delete.aspx?id={0}" />
    </Columns>
  </asp:DataGrid>
</form>
</body>
</html>
