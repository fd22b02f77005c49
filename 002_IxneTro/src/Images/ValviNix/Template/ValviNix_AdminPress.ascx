<%@ Control %>
<p><asp:Literal id="AdminPress" runat="server" /></p>
<p><asp:Button id="Submit" runat="server" Text="保存权限" /></p>
