<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNix_Admin" %>
<html>
<head><title>管理员</title></head>
<body>
<p><a href="ValviNix_Admin.aspx">管理员列表</a> | <a href="ValviNix_Admin.aspx?ActionType=Add">添加管理员</a></p>
<form id="Form1" runat="server">
<ValviNix:ValviNixAdminList id="MyValviNixAdminList" runat="server" />
<ValviNix:ValviNixAdmin id="MyValviNixAdmin" runat="server" />
<ValviNix:ValviNixAdminPress id="MyValviNixAdminPress" runat="server" />
</form>
</body>
</html>
