<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNix_Menu" %>
<html>
<head><title>菜单管理</title></head>
<body>
<form method="get" action="ValviNix_Menu.aspx">
<table id="TableAds" runat="server">
<tr><td>菜单分类：<ValviNix:ValviNixMenus id="MyValviNixMenus" runat="server" Name="ClassOrders" DefaultText="全部菜单" /> <input type="submit" value="列出"> | <a href="ValviNix_Menu.aspx?ActionType=Add">添加菜单</a></td></tr>
</table>
</form>
<form id="Form1" runat="server">
<ValviNix:ValviNixMenuList id="MyValviNixMenuList" runat="server" ControlName="MenuList" />
<ValviNix:ValviNixAddMenu id="MyValviNixAddMenu" runat="server" />
</form>
</body>
</html>
