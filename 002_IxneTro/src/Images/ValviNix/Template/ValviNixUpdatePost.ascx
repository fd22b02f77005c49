<%@ Control %>
<table>
<tr><th colspan="2">修复帖子</th></tr>
<tr><td>帖子ID</td><td><asp:TextBox id="BeginID" runat="server" Columns="6" /> 到 <asp:TextBox id="EndID" runat="server" Columns="6" /></td></tr>
<tr><td colspan="2"><asp:Button id="Submit_Repair" runat="server" Text="开始修复" /></td></tr>
</table>
