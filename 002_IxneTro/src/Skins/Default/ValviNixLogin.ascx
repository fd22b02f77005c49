<%@ Control %>
<table border="1" cellpadding="4" align="center"><tr><th colspan="2">用户登录</th></tr>
<tr><td>用户名</td><td><asp:TextBox ID="UserName" runat="server" /> <a href="ValviNixUserReg.aspx">注册新用户</a></td></tr>
<tr><td>密码</td><td><asp:TextBox ID="UserPassword" runat="server" TextMode="Password" /></td></tr>
<tr><td>保存登录</td><td><asp:RadioButtonList ID="CookieDate" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow">
<asp:ListItem Value="0" Selected="True">不保存</asp:ListItem><asp:ListItem Value="1">一天</asp:ListItem>
<asp:ListItem Value="2">一月</asp:ListItem><asp:ListItem Value="3">一年</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>登录方式</td><td><asp:RadioButtonList ID="UserHidden" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow">
<asp:ListItem Value="2" Selected="True">正常</asp:ListItem><asp:ListItem Value="1">隐身</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td colspan="2" align="center"><asp:Button ID="Submit_Login" runat="server" Text="登录" /></td></tr>
</table>
