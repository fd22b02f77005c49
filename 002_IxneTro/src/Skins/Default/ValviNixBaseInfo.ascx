<%@ Control %>
<ValviNix:ValviNixLogin ID="MyValviNixLogin" runat="server" IsQuickLogin="True" />
<asp:Repeater ID="ValviNixBaseInfo" runat="server"><ItemTemplate>
<table width="100%" border="1" cellpadding="3"><tr><th align="left">论坛统计</th></tr><tr><td>
主题总数：<%# DataBinder.Eval(Container.DataItem, "TopicCount") %>，帖子总数：<%# DataBinder.Eval(Container.DataItem, "PostCount") %>，
今日帖子：<%# DataBinder.Eval(Container.DataItem, "TodayCount") %>，昨日帖子：<%# DataBinder.Eval(Container.DataItem, "YesterDayCount") %>，
最高日帖：<%# DataBinder.Eval(Container.DataItem, "MaxPostCount") %><br>
会员总数：<%# DataBinder.Eval(Container.DataItem, "UserCount") %>，版面总数：<%# DataBinder.Eval(Container.DataItem, "ForumCount") %>，
最新会员：<a href="ValviNixShowUser.aspx?UserName=<%# DataBinder.Eval(Container.DataItem, "LastUser") %>"><%# DataBinder.Eval(Container.DataItem, "LastUser") %></a>，
最高在线：<%# DataBinder.Eval(Container.DataItem, "MaxOnline") %> 人（<%# DataBinder.Eval(Container.DataItem, "MaxOnlineDate") %>）
</td></tr></table>
</ItemTemplate></asp:Repeater>
