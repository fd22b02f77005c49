<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNix_User" %>
<html>
<head><title><asp:Literal id="LitForum_Name" runat="server" /> 用户管理</title></head>
<body>
<p><asp:HyperLink id="HYAll" runat="server" NavigateUrl="ValviNix_User.aspx?ActionType=UserSearch&SearchType=1" Text="所有用户" /> | <asp:HyperLink id="HYTop100" runat="server" NavigateUrl="ValviNix_User.aspx?ActionType=UserSearch&SearchType=2" Text="发帖前100" /> | <asp:HyperLink id="HYEnd100" runat="server" NavigateUrl="ValviNix_User.aspx?ActionType=UserSearch&SearchType=3" Text="发帖后100" /> | <asp:HyperLink id="HY24HLogin" runat="server" NavigateUrl="ValviNix_User.aspx?ActionType=UserSearch&SearchType=4" Text="24小时内登录" /> | <asp:HyperLink id="HY24HReg" runat="server" NavigateUrl="ValviNix_User.aspx?ActionType=UserSearch&SearchType=5" Text="24小时内注册" /> | <asp:HyperLink id="HYWaitFor" runat="server" NavigateUrl="ValviNix_User.aspx?ActionType=UserSearch&SearchType=6" Text="等待验证" /> | <asp:HyperLink id="HYMaster" runat="server" NavigateUrl="ValviNix_User.aspx?ActionType=UserSearch&SearchType=7" Text="管理团队" /> | <asp:HyperLink id="HYLock3" runat="server" NavigateUrl="ValviNix_User.aspx?ActionType=UserSearch&SearchType=8" Text="屏蔽用户" /> | <asp:HyperLink id="HYLock" runat="server" NavigateUrl="ValviNix_User.aspx?ActionType=UserSearch&SearchType=9" Text="锁定用户" /> | <asp:HyperLink id="HYSpecilUser" runat="server" NavigateUrl="ValviNix_User.aspx?ActionType=UserSearch&SearchType=10" Text="特殊权限用户" /> | <asp:HyperLink id="HYUnitUser" runat="server" NavigateUrl="ValviNix_User.aspx" Text="高级搜索" /></p>
<form id="Form1" runat="server">
<ValviNix:ValviNixUserList id="MyValviNixUserList" runat="server" />
<ValviNix:ValviNixUserModify id="MyValviNixUserModify" runat="server" IsAdmin="True" Template="Images/ValviNix/Template/ValviNixUserModify.ascx" />
<asp:Table id="UserPermission" runat="server">
<asp:TableRow><asp:TableHeaderCell><asp:Literal id="UserPermissionName" runat="server" /> 的版面权限（红色为有特殊权限的版面）</asp:TableHeaderCell></asp:TableRow>
</asp:Table>
<table id="TableAdvSearch" runat="server">
<tr><th colspan="2">高级搜索</th></tr>
<tr><td>最多显示</td><td><input type="text" name="MaxList" value="100"> 个</td></tr>
<tr><td>用户名</td><td><input type="text" name="UserName"> <input type="checkbox" name="ChkUserName" value="1">完全匹配</td></tr>
<tr><td>用户组</td><td><ValviNix:ValviNixUserGroups id="MyValviNixUserGroups" runat="server" /></td></tr>
<tr><td>用户等级</td><td><ValviNix:ValviNixUserGrades id="MyValviNixUserGrades" runat="server" /></td></tr>
<tr><td>Email 包含</td><td><input type="text" name="UserEmail"></td></tr>
<tr><td>OICQ/ICQ/MSN/主页 包含</td><td><input type="text" name="UserIM"></td></tr>
<tr><td>最后登录IP 包含</td><td><input type="text" name="UserLastIP"></td></tr>
<tr><td>头衔 包含</td><td><input type="text" name="UserTitle"></td></tr>
<tr><td>签名 包含</td><td><input type="text" name="UserSign"></td></tr>
<tr><td>详细资料 包含</td><td><input type="text" name="UserReal"></td></tr>
<tr><td>登录次数</td><td><select name="LoginNum"><option value="1">多于</option><option value="0">少于</option></select> <input type="text" name="LoginSearch"> 次</td></tr>
<tr><td>未登录天数</td><td><select name="NotLoginNum"><option value="1">多于</option><option value="0">少于</option></select> <input type="text" name="NotLoginSearch"> 天</td></tr>
<tr><td>注册天数</td><td><select name="RegNum"><option value="1">多于</option><option value="0">少于</option></select> <input type="text" name="RegSearch"> 天</td></tr>
<tr><td>发帖数</td><td><select name="PostNum"><option value="1">多于</option><option value="0">少于</option></select> <input type="text" name="PostSearch"> 篇</td></tr>
<tr><td colspan="2"><asp:Button id="Submit_Search" runat="server" Text="搜索" /></td></tr>
</table>
</form>
</body>
</html>
