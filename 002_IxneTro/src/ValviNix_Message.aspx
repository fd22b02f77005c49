<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNix_Message" %>
<html>
<head><title><asp:Literal id="LitForum_Name" runat="server" /></title></head>
<body>
<ValviNix:ValviNixMessage id="MyValviNixMessage" runat="server" ErrTemplate="Images/ValviNix/Template/ValviNixError.ascx" SucTemplate="Images/ValviNix/Template/ValviNixSuccess.ascx" ErrControls="ValviNixError" SucControls="ValviNixSuccess" />
</body>
</html>
