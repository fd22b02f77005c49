<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNixFriendList" %>
<%@ Register TagPrefix="ValviNix" TagName="ValviNixSplitPage" Src="Controls/ValviNixSplitPage.ascx" %>
<ValviNix:ValviNixHeader ID="MyValviNixHeader" runat="server" Template="ValviNixHeader.ascx" />
<form id="Form1" runat="server">
<ValviNix:ValviNixTop ID="MyValviNixTop" runat="server" Template="ValviNixTop.ascx" />
<ValviNix:ValviNixForumNav ID="MyValviNixForumNav" runat="server" />
<ValviNix:ValviNixMessage ID="MyValviNixMessage" runat="server" />
<ValviNix:ValviNixFriends ID="MyValviNixFriends" runat="server" Template="ValviNixFriends.ascx" ControlName="ValviNixFriends" />
<ValviNix:ValviNixSplitPage ID="MyValviNixSplitPage" runat="server" DefaultText="好友数" SplitType="1" />
</form>
<ValviNix:ValviNixFooter ID="MyValviNixFooter" runat="server" />
