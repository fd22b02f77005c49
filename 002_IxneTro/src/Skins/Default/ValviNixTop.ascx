<%@ Control %>
<asp:Repeater ID="ValviNixTop" runat="server"><ItemTemplate>
<table width="100%" border="0"><tr>
<td><a href="IxneTro.aspx">论坛首页</a> <span id="ValviNixMenu"></span></td>
<td align="right">选择风格：<ValviNix:ValviNixSkinList runat="server" IsJump="True" DefaultText="默认风格" JumpUrl="ValviNixSkinSelect.aspx?SkinID=" /></td>
</tr><tr><td colspan="2"><%# DataBinder.Eval(Container.DataItem, "Banner") %></td></tr></table>
<%# DataBinder.Eval(Container.DataItem, "Menu") %>
</ItemTemplate></asp:Repeater>
