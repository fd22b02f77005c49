<%@ Control %>
<table>
<tr><th colspan="2"><asp:Literal id="ShowAction" runat="server" Text="添加菜单" /></th></tr>
<tr><td>所属分类</td><td><ValviNix:ValviNixMenus id="MyValviNixMenus" runat="server" Name="ClassOrders" DefaultText="作为新分类" /></td></tr>
<tr><td>菜单名称</td><td><asp:TextBox id="MenuName" runat="server" /></td></tr>
<tr><td>菜单地址</td><td><asp:TextBox id="MenuUrl" runat="server" /></td></tr>
<tr><td>关键代码（数字）</td><td><asp:TextBox id="MenuKey" runat="server" /></td></tr>
<tr><td>是否显示</td><td><asp:RadioButtonList id="IsShow" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="1" Selected="True">显示</asp:ListItem><asp:ListItem Value="2">2</asp:ListItem><asp:ListItem Value="0">隐藏</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td colspan="2"><asp:Button id="Submit" runat="server" Text="提交" /></td></tr>
</table>
