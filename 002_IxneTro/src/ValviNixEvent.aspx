<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNixEvent" %>
<ValviNix:ValviNixHeader ID="MyValviNixHeader" runat="server" Template="ValviNixHeader.ascx" />
<form id="Form1" runat="server">
<ValviNix:ValviNixTop ID="MyValviNixTop" runat="server" Template="ValviNixTop.ascx" />
<ValviNix:ValviNixForumNav ID="MyValviNixForumNav" runat="server" />
<ValviNix:ValviNixMessage ID="MyValviNixMessage" runat="server" />
<table border="1" cellpadding="4" width="100%"><tr><th align="left">论坛事件</th></tr><tr><td>目前没有论坛事件。 <a href="ValviNixHelp.aspx">论坛帮助</a></td></tr></table>
</form>
<ValviNix:ValviNixFooter ID="MyValviNixFooter" runat="server" />
