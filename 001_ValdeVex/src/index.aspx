<%@ Page %>
<html>
<head><title>News administration</title></head>
<body>
<h1>News administration</h1>
<ul>
  <li><a href="news_frame.aspx">News</a></li>
  <li><a href="news_details.aspx">Add news</a></li>
  <li><a href="zones.aspx">Zones</a></li>
  <li><a href="newssettings.aspx">Display settings</a></li>
  <li><a href="newsusers.aspx">Users</a></li>
  <li><a href="config.aspx">Site settings</a></li>
  <li><a href="rssinfo.aspx">RSS feeds</a></li>
</ul>
</body>
</html>
