<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNixPostUpLoad" %>
<ValviNix:ValviNixHeader ID="MyValviNixHeader" runat="server" Template="ValviNixHeader.ascx" />
<form id="Form1" runat="server" enctype="multipart/form-data">
<ValviNix:ElsaFen ID="MyElsaFen" runat="server" />
</form>
</body></html>
