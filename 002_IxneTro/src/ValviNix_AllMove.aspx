<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNix_AllMove" %>
<html>
<head><title>批量移动</title></head>
<body>
<form id="Form1" runat="server">
<ValviNix:ValviNix_AllMove id="MyValviNix_AllMove" runat="server" />
</form>
</body>
</html>
