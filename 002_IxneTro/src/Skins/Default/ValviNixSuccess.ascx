<%@ Control %>
<table border="1" cellpadding="4" align="center"><tr><th>论坛成功信息</th></tr><tr><td>
<asp:Repeater ID="ValviNixSuccess" runat="server"><ItemTemplate><li><%# DataBinder.Eval(Container.DataItem, "Message") %></li></ItemTemplate></asp:Repeater>
<br><a href="IxneTro.aspx">论坛首页</a>
</td></tr></table>
