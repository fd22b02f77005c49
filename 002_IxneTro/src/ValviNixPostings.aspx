<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNixPostings" %>
<ValviNix:ValviNixHeader ID="MyValviNixHeader" runat="server" Template="ValviNixHeader.ascx" />
<form id="Form1" runat="server">
<ValviNix:ValviNixTop ID="MyValviNixTop" runat="server" Template="ValviNixTop.ascx" />
<ValviNix:ValviNixForumNav ID="MyValviNixForumNav" runat="server" />
<ValviNix:ValviNixPostings ID="MyValviNixPostings" runat="server" Template="ValviNixPostings.ascx" />
<ValviNix:ValviNixMessage ID="MyValviNixMessage" runat="server" />
</form>
<ValviNix:ValviNixFooter ID="MyValviNixFooter" runat="server" />
