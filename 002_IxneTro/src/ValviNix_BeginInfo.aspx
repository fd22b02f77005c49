<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNix_BeginInfo" %>
<html>
<head><title>论坛公告</title></head>
<body>
<form id="Form1" runat="server">
<table id="TableBeginInfo" runat="server">
<tr><td><a href="ValviNix_BeginInfo.aspx?FileName=RegText">注册条款</a> | <a href="ValviNix_BeginInfo.aspx?FileName=RegMailBody">注册邮件</a> | <a href="ValviNix_BeginInfo.aspx?FileName=SmsBody">注册短信</a></td></tr>
<tr><th><asp:Literal id="LitFileName" runat="server" /></th></tr>
</table>
<asp:TextBox id="TxtContent" runat="server" TextMode="MultiLine" Rows="12" Columns="60" />
</form>
</body>
</html>
