<%@ Control %>
<asp:Repeater id="QuickList" runat="server">
<HeaderTemplate><table border="1"><tr><th>名称</th><th>地址</th><th>图片</th><th>宽×高</th><th>说明</th><th>操作</th></tr></HeaderTemplate>
<ItemTemplate><tr><td><%# DataBinder.Eval(Container.DataItem, "QuickName") %></td><td><%# DataBinder.Eval(Container.DataItem, "QuickUrl") %></td><td><%# DataBinder.Eval(Container.DataItem, "QuickPic") %></td><td><%# DataBinder.Eval(Container.DataItem, "PicWidth") %>×<%# DataBinder.Eval(Container.DataItem, "PicHeight") %></td><td><%# DataBinder.Eval(Container.DataItem, "QuickTitle") %></td><td><a href="ValviNix_Quick.aspx?ActionType=Modify&QuickID=<%# DataBinder.Eval(Container.DataItem, "QuickID") %>">修改</a> <a href="ValviNix_Quick.aspx?ActionType=Del&QuickID=<%# DataBinder.Eval(Container.DataItem, "QuickID") %>">删除</a></td></tr></ItemTemplate>
<FooterTemplate></table></FooterTemplate>
</asp:Repeater>
