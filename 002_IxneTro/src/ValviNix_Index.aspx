<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNix_Index" %>
<html>
<head><title>论坛管理</title></head>
<asp:PlaceHolder id="PlaFrames" runat="server">
<frameset cols="200,*">
<frame name="Menu" src="ValviNix_Index.aspx?Frame=Menu">
<frame name="Main" src="ValviNix_Main.aspx?Action=Main">
</frameset>
</asp:PlaceHolder>
<asp:PlaceHolder id="PlaMenu" runat="server">
<body>
<ValviNix:ValviNixQuickLaunch runat="server" LineSize="4" />
<asp:Literal id="LitMenu" runat="server" />
</body>
</asp:PlaceHolder>
</html>
