<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNixSms" %>
<ValviNix:ValviNixHeader ID="MyValviNixHeader" runat="server" Template="ValviNixHeader.ascx" />
<form id="Form1" runat="server">
<a href="IxneTro.aspx">论坛首页</a> → 论坛短消息
<ValviNix:ValviNixMessage ID="MyValviNixMessage" runat="server" />
<ValviNix:ValviNixSms ID="MyValviNixSms" runat="server" Template="ValviNixSms.ascx" />
</form>
<ValviNix:ValviNixFooter ID="MyValviNixFooter" runat="server" />
