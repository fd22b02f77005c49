<%@ Control %>
<table>
<tr><th colspan="2">按登录次数和发帖数重新计算用户金钱和经验</th></tr>
<tr><td>用户ID</td><td><asp:TextBox id="BeginID" runat="server" Columns="6" /> 到 <asp:TextBox id="EndID" runat="server" Columns="6" /></td></tr>
<tr><td colspan="2"><asp:Button id="Submit_ReCountMoney" runat="server" Text="开始计算" /></td></tr>
</table>
