<%@ Control %>
<asp:Repeater id="ValviNixDataList" runat="server">
<HeaderTemplate><table border="1"><tr><th>选择</th><th>编号</th><th>数据表</th><th>介绍</th><th>帖子数</th><th>默认</th></tr></HeaderTemplate>
<ItemTemplate><tr><td><input type="radio" name="IsDefault" value="<%# DataBinder.Eval(Container.DataItem, "ValviNixName") %>"></td><td><%# DataBinder.Eval(Container.DataItem, "ListID") %></td><td><%# DataBinder.Eval(Container.DataItem, "ValviNixName") %></td><td><%# DataBinder.Eval(Container.DataItem, "ValviNixReadMe") %></td><td><%# DataBinder.Eval(Container.DataItem, "PostCount") %></td><td><%# DataBinder.Eval(Container.DataItem, "IsDefault") %></td></tr></ItemTemplate>
<FooterTemplate></table></FooterTemplate>
</asp:Repeater>
<p><asp:Button id="Submit_Default" runat="server" Text="设为默认数据表" /></p>
<table>
<tr><th colspan="2">添加数据表</th></tr>
<tr><td>数据表名</td><td><asp:TextBox id="ValviNixName" runat="server" /></td></tr>
<tr><td>介绍</td><td><asp:TextBox id="ValviNixReadMe" runat="server" /></td></tr>
<tr><td colspan="2"><asp:Button id="Submit_Add" runat="server" Text="添加" /></td></tr>
</table>
