<%@ Control %>
<table>
<tr><th colspan="2"><asp:Literal id="ActionName" runat="server" /></th></tr>
<tr><td>管理员名</td><td><asp:TextBox id="AdminName" runat="server" /></td></tr>
<tr><td>密码</td><td><asp:TextBox id="AdminPassword" runat="server" TextMode="Password" /></td></tr>
<tr><td>前台用户名</td><td><asp:TextBox id="FrontUser" runat="server" /></td></tr>
<tr><td colspan="2"><asp:Button id="Submit" runat="server" /></td></tr>
</table>
