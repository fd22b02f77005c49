<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNix_LockIP" %>
<html>
<head><title>IP限制</title></head>
<body>
<form id="Form1" runat="server">
<ValviNix:ValviNixLockIPList id="MyValviNixLockIPList" runat="server" ControlName="LockIPList" />
<ValviNix:ValviNixLockIP id="MyValviNixLockIP" runat="server" />
</form>
</body>
</html>
