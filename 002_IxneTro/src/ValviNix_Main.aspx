<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNix_Main" %>
<html>
<head><title><asp:Literal id="LitForum_Name" runat="server" /> 管理首页</title></head>
<body>
<table id="TableForumInfo" runat="server">
<tr><td><ValviNix:ValviNixBaseInfo id="MyValviNixBaseInfo" runat="server" Template="Images/ValviNix/Template/ValviNixBaseInfo.ascx" ControlName="BaseInfoList" /></td></tr>
<tr><td><ValviNix:ValviNixCopyRight id="MyValviNixCopyRight" runat="server" /></td></tr>
<tr><td>
<table>
<tr><td>服务器</td><td><asp:Literal id="LitOS" runat="server" /><asp:Literal id="LitNetVer" runat="server" /></td></tr>
<tr><td>论坛路径</td><td><asp:Literal id="LitPhysicalPath" runat="server" /></td></tr>
<tr><td>邮件组件</td><td><asp:Literal id="LitEmailControls" runat="server" /></td></tr>
<tr><td>上传组件</td><td><asp:Literal id="LitUpLoadControls" runat="server" /></td></tr>
<ValviNix:ValviNixDesignGroup id="MyValviNixDesignGroup" runat="server" />
</table>
</td></tr>
</table>
<table id="TableHelpInfo" runat="server">
<tr><td><b>管理帮助</b></td></tr>
<tr><td>左边的菜单列出您可以管理的页面，点击后在本窗口打开；菜单上方是您的快捷方式，可在<a href="ValviNix_Quick.aspx">快捷方式</a>中添加。</td></tr>
<tr><td>每次操作的结果显示在提示页面中，管理操作记录在<a href="ValviNix_Event.aspx?LogType=1">论坛日志</a>里。<a href="ValviNix_Main.aspx?Action=Main">查看论坛信息</a></td></tr>
</table>
</body>
</html>
