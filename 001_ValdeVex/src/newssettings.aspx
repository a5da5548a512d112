<%@ Page Inherits="ValdeVex.NewsSettings" %>
<html>
<head><title>Display settings</title></head>
<body>
<form id="form1" runat="server">
  <p><a href="index.aspx">Menu</a></p>
  <p>Zone: <asp:DropDownList id="cmbZones" AutoPostBack="true" OnSelectedIndexChanged="SetSelected" runat="server" /></p>
  <h3>News list</h3>
  <p>Show as: <asp:RadioButtonList id="show_ticker" RepeatDirection="Horizontal" AutoPostBack="true" OnSelectedIndexChanged="setView" runat="server">
    <asp:ListItem>Ticker</asp:ListItem><asp:ListItem Selected="true">List</asp:ListItem></asp:RadioButtonList></p>
  <asp:Panel id="tickersettings" Visible="false" runat="server">
    <p>Mode: <asp:DropDownList id="tickermode" runat="server"><asp:ListItem>Fade</asp:ListItem><asp:ListItem>Scroll</asp:ListItem></asp:DropDownList></p>
    <p>Effect time (ms): <asp:TextBox id="scrollspeed" Text="2000" runat="server" /></p>
    <p>Time per item (ms): <asp:TextBox id="scrolldelay" Text="2000" runat="server" /></p>
  </asp:Panel>
  <asp:Panel id="listsettings" runat="server">
    <p>Items per page: <asp:TextBox id="itemnumber" Text="10" runat="server" /></p>
    <p>Order: <asp:RadioButtonList id="rbSorting" RepeatDirection="Horizontal" runat="server">
      <asp:ListItem Selected="true">Oldest first</asp:ListItem><asp:ListItem>Newest first</asp:ListItem></asp:RadioButtonList></p>
  </asp:Panel>
  <p>Show date: <asp:RadioButtonList id="show_date" RepeatDirection="Horizontal" runat="server">
    <asp:ListItem>Yes</asp:ListItem><asp:ListItem Selected="true">No</asp:ListItem></asp:RadioButtonList></p>
  <p>Show summary: <asp:RadioButtonList id="show_sum" RepeatDirection="Horizontal" runat="server">
    <asp:ListItem Selected="true">Yes</asp:ListItem><asp:ListItem>No</asp:ListItem></asp:RadioButtonList></p>
  <p>Width: <asp:TextBox id="width" Text="200" runat="server" /> Height: <asp:TextBox id="height" Text="200" runat="server" /></p>
  <p>Border: <asp:TextBox id="border" Text="1" runat="server" /> Padding: <asp:TextBox id="padding" Text="5" runat="server" /></p>
  <p>Background: <asp:TextBox id="bgcolor" Text="#FFFFFF" runat="server" /> Border colour: <asp:TextBox id="bdcolor" Text="#FFFFFF" runat="server" /></p>
  <p>Font: <asp:DropDownList id="font" runat="server">
    <asp:ListItem>Arial</asp:ListItem><asp:ListItem>Tahoma</asp:ListItem><asp:ListItem>Times</asp:ListItem><asp:ListItem>Verdana</asp:ListItem></asp:DropDownList>
    Size: <asp:TextBox id="font_size" Text="3" runat="server" /> Colour: <asp:TextBox id="fgcolor" Text="#000000" runat="server" /></p>
  <asp:CheckBoxList id="fontweight" RepeatDirection="Horizontal" runat="server"><asp:ListItem>Bold</asp:ListItem><asp:ListItem>Italic</asp:ListItem></asp:CheckBoxList>
  <h3>News item page</h3>
  <p>Show date: <asp:RadioButtonList id="dshow_date" RepeatDirection="Horizontal" runat="server">
    <asp:ListItem Selected="true">Yes</asp:ListItem><asp:ListItem>No</asp:ListItem></asp:RadioButtonList></p>
  <p>Background: <asp:TextBox id="dbgcolor" Text="#FFFFFF" runat="server" /> Font: <asp:TextBox id="dfont" Text="Tahoma" runat="server" />
    Size: <asp:TextBox id="dfont_size" Text="12" runat="server" /> Colour: <asp:TextBox id="dfgcolor" Text="#000000" runat="server" /></p>
  <asp:CheckBoxList id="dfontweight" RepeatDirection="Horizontal" runat="server"><asp:ListItem>Bold</asp:ListItem><asp:ListItem>Italic</asp:ListItem></asp:CheckBoxList>
  <p>Allow e-mail: <asp:RadioButtonList id="allowemail" RepeatDirection="Horizontal" runat="server">
    <asp:ListItem Selected="true">Yes</asp:ListItem><asp:ListItem>No</asp:ListItem></asp:RadioButtonList></p>
  <p>Window height: <asp:TextBox id="dwinh" Text="400" runat="server" /> width: <asp:TextBox id="dwinw" Text="400" runat="server" /></p>
  <p><asp:Button id="save" Text="Save" OnClick="SaveSettings" runat="server" /></p>
</form>
</body>
</html>
