<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNixShowPost" %>
<ValviNix:ValviNixHeader ID="MyValviNixHeader" runat="server" Template="ValviNixHeader.ascx" />
<form id="Form1" runat="server">
<ValviNix:ValviNixTop ID="MyValviNixTop" runat="server" Template="ValviNixTop.ascx" />
<ValviNix:ValviNixForumNav ID="MyValviNixForumNav" runat="server" />
<ValviNix:ValviNixMessage ID="MyValviNixMessage" runat="server" />
<ValviNix:ValviNixShowPost ID="MyValviNixShowPost" runat="server" Template="ValviNixShowPost.ascx" />
<ValviNix:ValviNixPostControls ID="MyValviNixPostControls" runat="server" Template="ValviNixPostControls.ascx" />
<ValviNix:ValviNixNewPost ID="MyValviNixNewPost" runat="server" Template="ValviNixQuickReply.ascx" PostType="4" />
</form>
<ValviNix:ValviNixFooter ID="MyValviNixFooter" runat="server" />
