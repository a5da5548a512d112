<%@ Page Inherits="ValdeVex.ShowNews" %>
<%@ Register TagPrefix="mt" Namespace="MelbeTia.ServerControls" Assembly="MelbeTia.ServerControls" %>
<html>
<head><title>News</title></head>
<body id="BodyTag" runat="server">
<form id="form1" runat="server">
  <mt:NitroScroll id="NitroScroll1" runat="server" />
  <asp:DataGrid id="NewsGrid" AutoGenerateColumns="false" ShowHeader="false" AllowPaging="true"
      OnPageIndexChanged="NewsGridPaging" runat="server">
    <Columns>
      <asp:TemplateColumn>
        <ItemTemplate>
          <asp:Label id="newsdate" Visible="<%# ShowDate() %>" Text='<%# Eval("datefrom") %>' runat="server" />
          <div class="newstitle"><%# Eval("newstitle") %></div>
          <asp:Label id="newssum" Visible="<%# ShowSummary() %>" Text='<%# Eval("newssum") %>' runat="server" />
          <a class="readmore" href='showdetails.aspx?id=<%# Eval("newsid") %>&amp;zone=<%# zone %>' target="_blank">[Read more...]</a>
        </ItemTemplate>
      </asp:TemplateColumn>
    </Columns>
  </asp:DataGrid>
</form>
</body>
</html>
