<%@ Control %>
<table width="100%" border="1" cellpadding="3">
<asp:Repeater ID="ValviNixForumClass" runat="server"><ItemTemplate>
<tr><th colspan="5" align="left"><a href="ValviNixTopicList.aspx?ForumID=<%# DataBinder.Eval(Container.DataItem, "ForumID") %>"><%# DataBinder.Eval(Container.DataItem, "ForumName") %></a></th></tr>
<tr><td>版面</td><td>主题</td><td>帖子</td><td>今日</td><td>最后发表</td></tr>
<asp:Repeater ID="ValviNixForumChild" runat="server"><ItemTemplate>
<tr><td><a href="ValviNixTopicList.aspx?ForumID=<%# DataBinder.Eval(Container.DataItem, "ForumID") %>"><%# DataBinder.Eval(Container.DataItem, "ForumName") %></a>
（<%# DataBinder.Eval(Container.DataItem, "ForumShowPicTitle") %>）<br><%# DataBinder.Eval(Container.DataItem, "ForumReadme") %><br>版主：<%# DataBinder.Eval(Container.DataItem, "ForumMaster") %></td>
<td><%# DataBinder.Eval(Container.DataItem, "TotalTopic") %></td><td><%# DataBinder.Eval(Container.DataItem, "TotalPost") %></td><td><%# DataBinder.Eval(Container.DataItem, "TodayPost") %></td>
<td><a href="ValviNixShowPost.aspx?<%# DataBinder.Eval(Container.DataItem, "LastPostInfo_LastUrl") %>"><%# DataBinder.Eval(Container.DataItem, "LastPostInfo_Topic") %></a><br><%# DataBinder.Eval(Container.DataItem, "LastPostInfo_Author") %> <%# DataBinder.Eval(Container.DataItem, "LastPostInfo_Date") %></td></tr>
</ItemTemplate></asp:Repeater>
</ItemTemplate></asp:Repeater>
</table>
