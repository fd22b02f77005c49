<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNix_UserGrade" %>
<html>
<head><title>用户等级</title></head>
<body>
<p><a href="ValviNix_UserGrade.aspx">用户等级</a> | <a href="ValviNix_UserGrade.aspx?ActionType=Add">添加等级</a></p>
<form id="Form1" runat="server">
<asp:Table id="MyValviNixUserGrade" runat="server" BorderWidth="1" GridLines="Both">
<asp:TableRow><asp:TableHeaderCell ColumnSpan="6">用户等级设置</asp:TableHeaderCell></asp:TableRow>
<asp:TableRow><asp:TableHeaderCell>等级名称</asp:TableHeaderCell><asp:TableHeaderCell>等级</asp:TableHeaderCell><asp:TableHeaderCell>最少发帖</asp:TableHeaderCell><asp:TableHeaderCell>图片</asp:TableHeaderCell><asp:TableHeaderCell>用户组</asp:TableHeaderCell><asp:TableHeaderCell>操作</asp:TableHeaderCell></asp:TableRow>
<asp:TableRow><asp:TableCell ColumnSpan="6"><input type="submit" value="保存全部等级"></asp:TableCell></asp:TableRow>
</asp:Table>
<ValviNix:ValviNixAddGrade id="MyValviNixAddGrade" runat="server" />
<ValviNix:ValviNixPerss id="MyValviNixPerss" runat="server" ControlType="2" />
</form>
</body>
</html>
