<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNixUserReg" %>
<ValviNix:ValviNixHeader ID="MyValviNixHeader" runat="server" Template="ValviNixHeader.ascx" />
<form id="Form1" runat="server">
<ValviNix:ValviNixTop ID="MyValviNixTop" runat="server" Template="ValviNixTop.ascx" />
<ValviNix:ValviNixForumNav ID="MyValviNixForumNav" runat="server" />
<ValviNix:ValviNixNewUser ID="MyValviNixNewUser" runat="server" />
<ValviNix:ValviNixMessage ID="MyValviNixMessage" runat="server" />
</form>
<ValviNix:ValviNixFooter ID="MyValviNixFooter" runat="server" />
