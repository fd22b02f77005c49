<%@ Control %>
<table border="1" cellpadding="3" width="100%">
<tr><th>标题</th><th>作者</th><th>时间</th></tr>
<asp:Repeater ID="ValviNixQueryResult" runat="server"><ItemTemplate>
<tr><td><a href="ValviNixShowPost.aspx?ForumID=<%# DataBinder.Eval(Container.DataItem, "ForumID") %>&TopicID=<%# DataBinder.Eval(Container.DataItem, "TopicID") %>"><%# HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "Title")) %></a></td>
<td><a href="ValviNixShowUser.aspx?UserName=<%# HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "TopicAuthor")) %>"><%# HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "TopicAuthor")) %></a></td>
<td><%# DataBinder.Eval(Container.DataItem, "LastPostInfo_Date") %></td></tr>
</ItemTemplate></asp:Repeater>
</table>
<a href="ValviNixSearch.aspx">重新搜索</a>
