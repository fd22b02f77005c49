<%@ Page AutoEventWireup="false" %>
<html>
<head><title>ElsaFen</title></head>
<body>
<form id="form" method="post" enctype="multipart/form-data" runat="server">
<ElsaFen:ElsaFen id="Upload" runat="server" />
</form>
</body>
</html>
