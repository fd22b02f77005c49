<%@ Control %>
<table border="1" cellpadding="3"><tr><th colspan="3">投票</th></tr>
<asp:Repeater ID="ValviNixShowVote" runat="server"><ItemTemplate>
<tr><td><%# DataBinder.Eval(Container.DataItem, "ItemIndex") %></td><td><%# DataBinder.Eval(Container.DataItem, "VoteItem") %></td><td><%# DataBinder.Eval(Container.DataItem, "VoteCount") %> 票</td></tr>
</ItemTemplate></asp:Repeater>
</table>
