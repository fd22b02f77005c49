<%@ Page AutoEventWireup="false" %>
<html>
<head><title>系统信息</title></head>
<body>
<ValviNix:ValviNixSystemInfo runat="server" Text="<p>您的IP：{$GuestIP$}<br>操作系统：{$GuestOS$}<br>浏览器：{$GuestBrowser$}</p>" />
</body>
</html>
