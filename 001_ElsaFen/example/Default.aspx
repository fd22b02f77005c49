<%@ Page AutoEventWireup="false" %>
<html>
<head><title>ElsaFen</title></head>
<body>
<iframe id="UpLoadFrame" src="Upload.aspx" width="100%" height="60" frameborder="0" scrolling="no"></iframe>
</body>
</html>
