<%@ Control %>
<iframe src="shownews.aspx?zone=<%= Attributes["zone"] %>" width="100%" height="300" frameborder="0"></iframe>
