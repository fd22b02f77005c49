<%@ Control %>
<table>
<tr><th colspan="2">添加用户等级</th></tr>
<tr><td>等级名称</td><td><asp:TextBox id="UserGradeName" runat="server" /></td></tr>
<tr><td>最少发帖数</td><td><asp:TextBox id="LeastPost" runat="server" /></td></tr>
<tr><td>等级图片</td><td><asp:TextBox id="UserGradePic" runat="server" /></td></tr>
<tr><td>所属用户组</td><td><ValviNix:ValviNixUserGroups id="MyValviNixUserGroups" runat="server" Name="UserGroupID" IsGrade="True" /></td></tr>
<tr><td colspan="2"><asp:Button id="Submit_Add" runat="server" Text="添加" /></td></tr>
</table>
