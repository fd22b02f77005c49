<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNix_BadWords" %>
<html>
<head><title><asp:Literal id="LitForum_Name" runat="server" />过滤字符</title></head>
<body>
<form id="Form1" runat="server">
<table id="TableBadWords" runat="server">
<tr><th colspan="2">过滤字符（多个用|分隔）</th></tr>
<tr><td>帖子中过滤的字符</td><td><asp:TextBox id="TxtBadWords" runat="server" Columns="60" /></td></tr>
<tr><td>注册时禁用的用户名</td><td><asp:TextBox id="TxtRegSplit" runat="server" Columns="60" /></td></tr>
<tr><td colspan="2"><input type="submit" value="保存"></td></tr>
</table>
</form>
</body>
</html>
