<%@ Control %>
<html>
<head>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<title id="Title" runat="server"></title>
<asp:Literal ID="CssPath" runat="server" />
</head>
<body>
