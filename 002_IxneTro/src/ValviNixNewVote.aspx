<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNixNewVote" %>
<ValviNix:ValviNixHeader ID="MyValviNixHeader" runat="server" Template="ValviNixHeader.ascx" />
<form id="Form1" runat="server">
<ValviNix:ValviNixTop ID="MyValviNixTop" runat="server" Template="ValviNixTop.ascx" />
<ValviNix:ValviNixForumNav ID="MyValviNixForumNav" runat="server" />
<ValviNix:ValviNixNewPost ID="MyValviNixNewPost" runat="server" Template="ValviNixNewPost.ascx" PostType="1" />
<ValviNix:ValviNixMessage ID="MyValviNixMessage" runat="server" />
</form>
<ValviNix:ValviNixFooter ID="MyValviNixFooter" runat="server" />
