<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNix_UserGroup" %>
<html>
<head><title>用户组</title></head>
<body>
<p><a href="ValviNix_UserGroup.aspx">用户组列表</a> | <a href="ValviNix_UserGroup.aspx?ActionType=Add">添加用户组</a></p>
<form id="Form1" runat="server">
<asp:Table id="MyValviNixUserGroup" runat="server" BorderWidth="1" GridLines="Both">
<asp:TableRow><asp:TableHeaderCell>用户组</asp:TableHeaderCell><asp:TableHeaderCell>用户数</asp:TableHeaderCell><asp:TableHeaderCell>操作</asp:TableHeaderCell><asp:TableHeaderCell>用户</asp:TableHeaderCell></asp:TableRow>
</asp:Table>
<ValviNix:ValviNixPerss id="MyValviNixAddGroup" runat="server" />
<ValviNix:ValviNixPerss id="MyValviNixEditGroup" runat="server" ControlType="3" />
</form>
</body>
</html>
