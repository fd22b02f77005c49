<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNix_PostData" %>
<html>
<head><title>帖子数据</title></head>
<body>
<p><a href="ValviNix_PostData.aspx?Action=DefaultTable">默认数据表</a> | <a href="ValviNix_PostData.aspx">帖子数据</a></p>
<form id="Form1" runat="server">
<ValviNix:ValviNixDataList id="MyValviNixDataList" runat="server" />
<ValviNix:ValviNixFlush id="MyValviNixFlush" runat="server" />
<ValviNix:ValviNixPostData id="MyValviNixPostData" runat="server" />
</form>
</body>
</html>
