<%@ Control %>
<table width="100%" border="1" cellpadding="3"><tr><th align="left">快速登录</th></tr><tr><td>
用户名：<asp:TextBox ID="UserName" runat="server" Columns="12" />
密码：<asp:TextBox ID="UserPassword" runat="server" TextMode="Password" Columns="12" />
<asp:DropDownList ID="CookieDate" runat="server">
<asp:ListItem Value="0" Selected="True">不保存</asp:ListItem><asp:ListItem Value="1">保存一天</asp:ListItem>
<asp:ListItem Value="2">保存一月</asp:ListItem><asp:ListItem Value="3">保存一年</asp:ListItem>
</asp:DropDownList>
<asp:DropDownList ID="UserHidden" runat="server">
<asp:ListItem Value="2" Selected="True">正常登录</asp:ListItem><asp:ListItem Value="1">隐身登录</asp:ListItem>
</asp:DropDownList>
<asp:Button ID="Submit_Login" runat="server" Text="登录" />
<a href="ValviNixUserReg.aspx">注册新用户</a>
</td></tr></table>
