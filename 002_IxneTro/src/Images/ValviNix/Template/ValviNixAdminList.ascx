<%@ Control %>
<asp:Repeater id="ValviNixAdminList" runat="server">
<HeaderTemplate><table border="1"><tr><th>编号</th><th>管理员</th><th>最后登录</th><th>最后IP</th><th>操作</th></tr></HeaderTemplate>
<ItemTemplate><tr><td><%# DataBinder.Eval(Container.DataItem, "AdminID") %></td><td><%# DataBinder.Eval(Container.DataItem, "AdminName") %></td><td><%# DataBinder.Eval(Container.DataItem, "LastLogin") %></td><td><%# DataBinder.Eval(Container.DataItem, "AdminLastIP") %></td><td><a href="ValviNix_Admin.aspx?ActionType=Edit&AdminID=<%# DataBinder.Eval(Container.DataItem, "AdminID") %>">修改</a> <a href="ValviNix_Admin.aspx?ActionType=Press&AdminID=<%# DataBinder.Eval(Container.DataItem, "AdminID") %>">权限</a></td></tr></ItemTemplate>
<FooterTemplate></table></FooterTemplate>
</asp:Repeater>
