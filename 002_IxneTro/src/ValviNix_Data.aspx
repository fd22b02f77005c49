<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNix_Data" %>
<html>
<head><title>数据库管理</title></head>
<body>
<p><b>数据库管理</b></p>
<p><a href="ValviNix_Main.aspx?Action=Main">返回管理首页</a></p>
</body>
</html>
