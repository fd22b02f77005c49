<%@ Page AutoEventWireup="false" Inherits="IxneTro.Index" %>
<ValviNix:ValviNixHeader ID="MyValviNixHeader" runat="server" Template="ValviNixHeader.ascx" />
<form id="Form1" runat="server">
<ValviNix:ValviNixTop ID="MyValviNixTop" runat="server" Template="ValviNixTop.ascx" />
<ValviNix:ValviNixMessage ID="MyValviNixMessage" runat="server" />
<ValviNix:ValviNixBaseInfo ID="MyValviNixNewInfo" runat="server" Template="ValviNixBaseInfo.ascx" ControlName="ValviNixBaseInfo" IsFront="True" />
<ValviNix:ValviNixForumGroups ID="MyForumGroupsList" runat="server" />
<ValviNix:ValviNixControls ID="MyValviNixControls" runat="server" Template="ValviNixControls.ascx" ControlName="MyValviNixOnline" />
<ValviNix:ValviNixLink ID="MyValviNixLink" runat="server" Template="ValviNixLink.ascx" ControlName="LitValviNixLink" LineSize="6" />
</form>
<ValviNix:ValviNixFooter ID="MyValviNixFooter" runat="server" />
