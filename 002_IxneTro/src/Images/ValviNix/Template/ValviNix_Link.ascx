<%@ Control %>
<asp:Repeater id="LinkList" runat="server">
<HeaderTemplate><table border="1"><tr><th>编号</th><th>名称</th><th>介绍</th><th>地址</th><th>Logo</th><th>以 Logo 显示</th><th>操作</th></tr></HeaderTemplate>
<ItemTemplate><tr><td><%# DataBinder.Eval(Container.DataItem, "LinkID") %></td><td><%# DataBinder.Eval(Container.DataItem, "LinkName") %></td><td><%# DataBinder.Eval(Container.DataItem, "LinkReadMe") %></td><td><%# DataBinder.Eval(Container.DataItem, "LinkUrl") %></td><td><%# DataBinder.Eval(Container.DataItem, "LogoUrl") %></td><td><%# DataBinder.Eval(Container.DataItem, "IsLogo") %></td><td><a href="ValviNix_Link.aspx?ActionType=Edit&LinkID=<%# DataBinder.Eval(Container.DataItem, "LinkID") %>">修改</a> <a href="ValviNix_Link.aspx?ActionType=Del&LinkID=<%# DataBinder.Eval(Container.DataItem, "LinkID") %>">删除</a></td></tr></ItemTemplate>
<FooterTemplate></table></FooterTemplate>
</asp:Repeater>
