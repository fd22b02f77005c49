<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNixPermission" %>
<html>
<head><meta http-equiv="Content-Type" content="text/html; charset=utf-8"><title>论坛权限说明</title></head>
<body>
<a href="IxneTro.aspx">论坛首页</a> → 论坛权限说明
<table border="1" cellpadding="4" width="100%"><tr><th align="left">论坛权限说明</th></tr><tr><td>
每个会员属于一个用户组（客人、注册用户、版主、超级版主、管理员等），用户组决定能否浏览版面、查看会员资料、发帖、上传和发短消息。<br>
版面还可以设为认证版面、VIP版面、隐藏版面或锁定版面，只有有权限的会员才能进入。<br>
客人只能浏览；要发帖、发短消息和搜索，请先<a href="ValviNixUserReg.aspx">注册</a>并<a href="ValviNixLogin.aspx">登录</a>。更多说明见<a href="ValviNixHelp.aspx">论坛帮助</a>。
</td></tr></table>
</body>
</html>
