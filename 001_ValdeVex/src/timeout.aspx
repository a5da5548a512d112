<%@ Page %>
<html>
<head><title>Session ended</title></head>
<body>
<p>Your session has ended. <a href="default.aspx">Log in again</a>.</p>
</body>
</html>
