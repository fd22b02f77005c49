<%@ Control %>
<table width="100%" border="1" cellpadding="3"><tr><th align="left">友情链接</th></tr><tr><td><asp:Literal ID="LitValviNixLink" runat="server" /></td></tr></table>
