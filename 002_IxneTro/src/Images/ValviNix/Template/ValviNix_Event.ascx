<%@ Control %>
<p><b><asp:Literal id="LitLogType" runat="server" /></b></p>
<asp:Repeater id="EventList" runat="server">
<HeaderTemplate><table border="1"><tr><th>选择</th><th>编号</th><th>操作者</th><th>内容</th><th>页面</th><th>时间</th><th>IP</th></tr></HeaderTemplate>
<ItemTemplate><tr><td><input type="checkbox" name="LogID" value="<%# DataBinder.Eval(Container.DataItem, "LogID") %>"></td><td><%# DataBinder.Eval(Container.DataItem, "LogID") %></td><td><%# DataBinder.Eval(Container.DataItem, "Author") %></td><td><%# DataBinder.Eval(Container.DataItem, "Content") %></td><td><%# DataBinder.Eval(Container.DataItem, "OObject") %></td><td><%# DataBinder.Eval(Container.DataItem, "PublicTime") %></td><td><%# DataBinder.Eval(Container.DataItem, "AuthorIP") %></td></tr></ItemTemplate>
<FooterTemplate></table></FooterTemplate>
</asp:Repeater>
<p><input type="submit" name="Submit_Del" value="删 除"> <input type="submit" name="Submit_Del" value="清空日志"></p>
