<%@ Control %>
<table border="1" cellpadding="4" align="center"><tr><th>论坛错误信息</th></tr><tr><td>
<asp:Repeater ID="ValviNixError" runat="server"><ItemTemplate><li><%# DataBinder.Eval(Container.DataItem, "Message") %></li></ItemTemplate></asp:Repeater>
<br><a href="javascript:history.go(-1)">返回上一页</a> <a href="IxneTro.aspx">论坛首页</a>
</td></tr></table>
