<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNix_Event" %>
<html>
<head><title>论坛日志</title></head>
<body>
<form id="Form1" runat="server">
<p><a href="ValviNix_Event.aspx?LogType=0">所有日志</a> | <a href="ValviNix_Event.aspx?LogType=1">后台日志</a> | <a href="ValviNix_Event.aspx?LogType=2">贴子管理</a> | <a href="ValviNix_Event.aspx?LogType=3">固顶操作</a> | <a href="ValviNix_Event.aspx?LogType=4">用户奖惩</a> | <a href="ValviNix_Event.aspx?LogType=5">用户处理</a></p>
<ValviNix:ValviNix_Event id="MyValviNix_Event" runat="server" ControlName="EventList" />
<ValviNix:ValviNixSplitPage id="MyValviNixSplitPage" runat="server" DefaultText="日志数" SplitType="1" />
</form>
</body>
</html>
