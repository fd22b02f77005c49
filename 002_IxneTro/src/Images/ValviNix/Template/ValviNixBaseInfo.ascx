<%@ Control %>
<asp:Repeater id="BaseInfoList" runat="server">
<ItemTemplate>
<table>
<tr><th colspan="4">论坛统计</th></tr>
<tr><td>注册用户</td><td><%# DataBinder.Eval(Container.DataItem, "UserCount") %></td><td>待验证用户</td><td><%# DataBinder.Eval(Container.DataItem, "NotPassUser") %></td></tr>
<tr><td>主题数</td><td><%# DataBinder.Eval(Container.DataItem, "TopicCount") %></td><td>帖子数</td><td><%# DataBinder.Eval(Container.DataItem, "PostCount") %></td></tr>
<tr><td>今日帖子</td><td><%# DataBinder.Eval(Container.DataItem, "TodayCount") %></td><td>昨日帖子</td><td><%# DataBinder.Eval(Container.DataItem, "YesterDayCount") %></td></tr>
<tr><td>最高日帖</td><td><%# DataBinder.Eval(Container.DataItem, "MaxPostCount") %></td><td>版面数</td><td><%# DataBinder.Eval(Container.DataItem, "ForumCount") %></td></tr>
<tr><td>最高在线</td><td><%# DataBinder.Eval(Container.DataItem, "MaxOnline") %>（<%# DataBinder.Eval(Container.DataItem, "MaxOnlineDate") %>）</td><td>最新用户</td><td><%# DataBinder.Eval(Container.DataItem, "LastUser") %></td></tr>
</table>
</ItemTemplate>
</asp:Repeater>
