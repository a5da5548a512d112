<%@ Page %>
<%@ Register TagPrefix="mt" Namespace="MelbeTia.ServerControls" Assembly="MelbeTia.ServerControls" %>
<html>
<head><title>NitroScroll example</title></head>
<body>
<form id="form1" runat="server">
  <mt:NitroScroll id="NitroScroll1" Mode="FadeAndScroll" Width="300px" Height="80px" ScrollDelay="2000"
      FadeStartColor="White" FadeEndColor="Navy" BorderWidth="1px" runat="server">
    <mt:ScrollItem>First item: <b>plain</b> text.</mt:ScrollItem>
    <mt:ScrollItem>Second item, with <a href="#">a link</a>.</mt:ScrollItem>
    <mt:ScrollItem Visible="false">Hidden item, never shown.</mt:ScrollItem>
    <mt:ScrollItem UserControl="item.ascx" />
  </mt:NitroScroll>
</form>
</body>
</html>
