<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNixBaseModify" %>
<ValviNix:ValviNixHeader ID="MyValviNixHeader" runat="server" Template="ValviNixHeader.ascx" />
<form id="Form1" runat="server">
<ValviNix:ValviNixForumNav ID="MyValviNixForumNav" runat="server" />
<ValviNix:ValviNixMessage ID="MyValviNixMessage" runat="server" />
<table border="1" cellpadding="4" width="100%"><tr><th align="left">基本资料修改</th></tr><tr><td>请到<a href="ValviNixUserModify.aspx">修改个人资料</a>页修改你的基本资料。</td></tr></table>
</form>
<ValviNix:ValviNixFooter ID="MyValviNixFooter" runat="server" />
