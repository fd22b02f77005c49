<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNixShowUser" %>
<ValviNix:ValviNixHeader ID="MyValviNixHeader" runat="server" Template="ValviNixHeader.ascx" />
<form id="Form1" runat="server">
<ValviNix:ValviNixTop ID="MyValviNixTop" runat="server" Template="ValviNixTop.ascx" />
<ValviNix:ValviNixForumNav ID="MyValviNixForumNav" runat="server" />
<ValviNix:ValviNixMessage ID="MyValviNixMessage" runat="server" />
<ValviNix:ValviNixShowUser ID="MyValviNixShowUser" runat="server" Template="ValviNixShowUser.ascx" />
</form>
<ValviNix:ValviNixFooter ID="MyValviNixFooter" runat="server" />
