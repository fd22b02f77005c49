<%@ Control %>
<asp:Repeater id="MenuList" runat="server">
<HeaderTemplate><table border="1"><tr><th>编号</th><th>名称</th><th>地址</th><th>分类</th><th>排序</th><th>层次</th><th>关键代码</th><th>显示</th><th>操作</th></tr></HeaderTemplate>
<ItemTemplate><tr><td><%# DataBinder.Eval(Container.DataItem, "MenuID") %></td><td><%# DataBinder.Eval(Container.DataItem, "MenuName") %></td><td><%# DataBinder.Eval(Container.DataItem, "MenuUrl") %></td><td><%# DataBinder.Eval(Container.DataItem, "ClassOrders") %></td><td><%# DataBinder.Eval(Container.DataItem, "MenuOrders") %></td><td><%# DataBinder.Eval(Container.DataItem, "MenuDepth") %></td><td><%# DataBinder.Eval(Container.DataItem, "MenuKey") %></td><td><%# DataBinder.Eval(Container.DataItem, "IsShow") %></td><td><a href="ValviNix_Menu.aspx?ActionType=MenuModify&MenuID=<%# DataBinder.Eval(Container.DataItem, "MenuID") %>">修改</a> <a href="ValviNix_Menu.aspx?ActionType=Del&MenuID=<%# DataBinder.Eval(Container.DataItem, "MenuID") %>">删除</a></td></tr></ItemTemplate>
<FooterTemplate></table></FooterTemplate>
</asp:Repeater>
