<%@ Control %>
<table>
<tr><th colspan="2">限制IP</th></tr>
<tr><td>起始IP</td><td><asp:TextBox id="BeginIP" runat="server" /></td></tr>
<tr><td>结束IP</td><td><asp:TextBox id="EndIP" runat="server" /></td></tr>
<tr><td colspan="2"><asp:Button id="Submit" runat="server" Text="限制" /></td></tr>
</table>
