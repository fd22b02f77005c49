<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNix_Link" %>
<html>
<head><title>友情链接</title></head>
<body>
<form id="Form1" runat="server">
<ValviNix:ValviNix_Link id="MyValviNix_Link" runat="server" ControlName="LinkList" />
<table>
<tr><th colspan="2">添加或修改链接（<a href="ValviNix_Link.aspx">添加新链接</a>）</th></tr>
<tr><td>名称</td><td><asp:TextBox id="LinkName" runat="server" /></td></tr>
<tr><td>介绍</td><td><asp:TextBox id="LinkReadMe" runat="server" /></td></tr>
<tr><td>地址</td><td><asp:TextBox id="LinkUrl" runat="server" /></td></tr>
<tr><td>Logo 地址</td><td><asp:TextBox id="LogoUrl" runat="server" /> <asp:CheckBox id="IsLogo" runat="server" Text="以 Logo 显示" /></td></tr>
<tr><td colspan="2"><input type="submit" value="保存"></td></tr>
</table>
</form>
</body>
</html>
