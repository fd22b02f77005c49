<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNix_Wealth" %>
<html>
<head><title><asp:Literal id="LitForum_Name" runat="server" /> 积分设置</title></head>
<body>
<form id="Form1" runat="server">
<table id="TableAds" runat="server">
<tr><th colspan="2">用户积分设置</th></tr>
<tr><td>注册时的金钱</td><td><asp:TextBox id="Default_UserSetting0" runat="server" /></td></tr>
<tr><td>注册时的经验</td><td><asp:TextBox id="Default_UserSetting1" runat="server" /></td></tr>
<tr><td>发帖加金钱</td><td><asp:TextBox id="Default_UserSetting2" runat="server" /></td></tr>
<tr><td>发帖加经验</td><td><asp:TextBox id="Default_UserSetting3" runat="server" /></td></tr>
<tr><td>删帖扣金钱</td><td><asp:TextBox id="Default_UserSetting4" runat="server" /></td></tr>
<tr><td>删帖扣经验</td><td><asp:TextBox id="Default_UserSetting5" runat="server" /></td></tr>
<tr><td>登录加金钱</td><td><asp:TextBox id="Default_UserSetting6" runat="server" /></td></tr>
<tr><td>登录加经验</td><td><asp:TextBox id="Default_UserSetting7" runat="server" /></td></tr>
<tr><td>积分设置8</td><td><asp:TextBox id="Default_UserSetting8" runat="server" /></td></tr>
<tr><td>积分设置9</td><td><asp:TextBox id="Default_UserSetting9" runat="server" /></td></tr>
<tr><td>积分设置10</td><td><asp:TextBox id="Default_UserSetting10" runat="server" /></td></tr>
<tr><td>积分设置11</td><td><asp:TextBox id="Default_UserSetting11" runat="server" /></td></tr>
<tr><td>保存到</td><td><asp:CheckBox id="IsDefault" runat="server" Text="论坛默认设置" /><br>以及所选版面：<br><asp:ListBox id="ForumSelected" runat="server" SelectionMode="Multiple" Rows="6" /></td></tr>
<tr><td colspan="2"><input type="submit" value="保存"></td></tr>
</table>
</form>
</body>
</html>
