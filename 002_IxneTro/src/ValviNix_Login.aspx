<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNix_Login" %>
<html>
<head><title><asp:Literal id="LitForum_Name" runat="server" /> 管理登录</title></head>
<body>
<form id="Form1" runat="server">
<ValviNix:ValviNixMessage id="MyValviNixMessage" runat="server" ErrControls="ValviNixError" />
<table id="TabLogin" runat="server">
<tr><th colspan="2"><asp:Literal id="LitLoginForumName" runat="server" /> 管理登录</th></tr>
<tr><td>管理员名</td><td><input type="text" name="UserName"></td></tr>
<tr><td>密码</td><td><input type="password" name="Password"></td></tr>
<tr><td>确认码</td><td><input type="text" name="VerifyCode"> <asp:Label id="VerifyCodeShow" runat="server" /></td></tr>
<tr><td colspan="2"><input type="submit" value="登录"></td></tr>
</table>
</form>
</body>
</html>
