<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNixSearch" %>
<%@ Register TagPrefix="ValviNix" TagName="ValviNixSplitPage" Src="Controls/ValviNixSplitPage.ascx" %>
<ValviNix:ValviNixHeader ID="MyValviNixHeader" runat="server" Template="ValviNixHeader.ascx" />
<form id="Form1" runat="server">
<ValviNix:ValviNixTop ID="MyValviNixTop" runat="server" Template="ValviNixTop.ascx" />
<ValviNix:ValviNixForumNav ID="MyValviNixForumNav" runat="server" />
<ValviNix:ValviNixMessage ID="MyValviNixMessage" runat="server" />
<ValviNix:ValviNixSearch ID="MyValviNixSearch" runat="server" Template="ValviNixSearch.ascx" />
<ValviNix:ValviNixQueryResult ID="MyValviNixQueryResult" runat="server" Template="ValviNixQueryResult.ascx" ControlName="ValviNixQueryResult" />
<ValviNix:ValviNixSplitPage ID="MyValviNixSplitPage" runat="server" DefaultText="主题数" SplitType="1" />
</form>
<ValviNix:ValviNixFooter ID="MyValviNixFooter" runat="server" />
