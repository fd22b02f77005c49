<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNix_AllDel" %>
<html>
<head><title>批量删除</title></head>
<body>
<form id="Form1" runat="server">
<ValviNix:ValviNix_AllDel id="MyValviNix_AllDel" runat="server" />
</form>
</body>
</html>
