<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNix_Quick" %>
<html>
<head><title>快捷方式</title></head>
<body>
<p><a href="ValviNix_Quick.aspx">我的快捷方式</a> | <a href="ValviNix_Quick.aspx?ActionType=Add">添加快捷方式</a></p>
<form id="Form1" runat="server">
<ValviNix:ValviNixQuickList id="MyValviNixQuickList" runat="server" ControlName="QuickList" />
<ValviNix:ValviNixAddQuick id="MyValviNixAddQuick" runat="server" />
</form>
</body>
</html>
