<%@ Page AutoEventWireup="false" %>
<html>
<head><title>ElsaFen</title></head>
<body>
<form id="Form1" method="post" enctype="multipart/form-data" runat="server">
<ElsaFen:ElsaFen id="Upload" runat="server" />
</form>
</body>
</html>
