<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNix_Update" %>
<html>
<head><title>更新数据</title></head>
<body>
<p><a href="ValviNix_Update.aspx">版面数据</a> | <a href="ValviNix_Update.aspx?ActionType=UpdateUser">用户数据</a></p>
<form id="Form1" runat="server">
<ValviNix:ValviNixUpdate id="MyValviNixUpdate" runat="server" />
<ValviNix:ValviNixUpdatePost id="MyValviNixUpdatePost" runat="server" />
<ValviNix:ValviNixUpdateUBB id="MyValviNixUpdateUBB" runat="server" />
<ValviNix:ValviNixUpdateUserPost id="MyValviNixUpdateUserPost" runat="server" />
<ValviNix:ValviNixUpdateUserGrade id="MyValviNixUpdateUserGrade" runat="server" />
<ValviNix:ValviNixUpdateUserMoney id="MyValviNixUpdateUserMoney" runat="server" />
</form>
</body>
</html>
