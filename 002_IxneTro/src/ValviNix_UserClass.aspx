<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNix_UserClass" %>
<html>
<head><title>门派管理</title></head>
<body>
<form id="Form1" runat="server">
<table id="TableAddUserClass" runat="server">
<tr><th colspan="2">添加门派</th></tr>
<tr><td>门派名称</td><td><input type="text" name="UserClassName"> <input type="submit" value="添加"></td></tr>
</table>
<table id="TableEditUserClass" runat="server">
<tr><th colspan="2">修改门派</th></tr>
<tr><td>门派名称</td><td><asp:TextBox id="UserClassName" runat="server" /> <input type="submit" value="修改"></td></tr>
</table>
<asp:Table id="TableUserClassList" runat="server">
<asp:TableRow><asp:TableHeaderCell>门派列表</asp:TableHeaderCell></asp:TableRow>
</asp:Table>
</form>
</body>
</html>
