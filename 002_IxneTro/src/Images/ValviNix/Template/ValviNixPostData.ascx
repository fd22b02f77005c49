<%@ Control %>
<p><asp:Button id="Submit_Move" runat="server" Text="开始转移" /></p>
