<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNixTopicList" %>
<ValviNix:ValviNixHeader ID="MyValviNixHeader" runat="server" Template="ValviNixHeader.ascx" />
<form id="Form1" runat="server">
<ValviNix:ValviNixTop ID="MyValviNixTop" runat="server" Template="ValviNixTop.ascx" />
<ValviNix:ValviNixForumNav ID="MyValviNixForumNav" runat="server" />
<ValviNix:ValviNixMessage ID="MyValviNixMessage" runat="server" />
<ValviNix:ValviNixForumGroups ID="MyForumGroupsList" runat="server" />
<ValviNix:ValviNixTopicList ID="MyValviNixTopicList" runat="server" Template="ValviNixTopicList.ascx" ControlName="ValviNixTopicList" />
<ValviNix:ValviNixControls ID="MyValviNixControls" runat="server" Template="ValviNixControls.ascx" ControlName="MyValviNixOnline" />
</form>
<ValviNix:ValviNixFooter ID="MyValviNixFooter" runat="server" />
