<%@ Control %>
<asp:Repeater id="LockIPList" runat="server">
<HeaderTemplate><table border="1"><tr><th>选择</th><th>编号</th><th>起始IP</th><th>结束IP</th></tr></HeaderTemplate>
<ItemTemplate><tr><td><input type="checkbox" name="ID" value="<%# DataBinder.Eval(Container.DataItem, "ID") %>"></td><td><%# DataBinder.Eval(Container.DataItem, "ID") %></td><td><%# DataBinder.Eval(Container.DataItem, "SIP1") %></td><td><%# DataBinder.Eval(Container.DataItem, "SIP2") %></td></tr></ItemTemplate>
<FooterTemplate></table></FooterTemplate>
</asp:Repeater>
<p><asp:Button id="Submit_UnLock" runat="server" Text="解除限制" /></p>
