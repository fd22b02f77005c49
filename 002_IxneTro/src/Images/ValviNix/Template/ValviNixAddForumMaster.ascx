<%@ Control %>
<table>
<tr><th colspan="2"><asp:Literal id="ActionName" runat="server" /></th></tr>
<tr><td>用户名</td><td><asp:TextBox id="UserName" runat="server" /></td></tr>
<tr><td>主版主</td><td><asp:RadioButtonList id="IsMainMaster" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0" Selected="True">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>审核通过</td><td><asp:RadioButtonList id="IsPassed" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0" Selected="True">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>介绍</td><td><asp:TextBox id="ReadMe" runat="server" /></td></tr>
<tr><td colspan="2"><asp:Button id="Submit" runat="server" /></td></tr>
</table>
