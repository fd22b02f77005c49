<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNix_Skin" %>
<html><head><meta http-equiv="refresh" content="0; URL=IxneTro.aspx"><title>IxneTro</title></head>
<body><a href="IxneTro.aspx">进入论坛</a></body></html>
