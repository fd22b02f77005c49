<%@ Control %>
<table width="100%" border="0"><tr><td>管理：
<asp:HyperLink ID="LockTopic" runat="server" Text="锁定" />
<asp:HyperLink ID="UnLockTopic" runat="server" Text="解锁" />
<asp:HyperLink ID="MoveTopic" runat="server" Text="移动" />
<asp:HyperLink ID="TopTopic" runat="server" Text="固顶" />
<asp:HyperLink ID="UpGrade" runat="server" Text="提升" />
<asp:HyperLink ID="DelTopic" runat="server" Text="删除" />
<asp:HyperLink ID="AwardTopic" runat="server" Text="奖励" />
<asp:HyperLink ID="Punish" runat="server" Text="惩罚" />
<asp:HyperLink ID="Repair" runat="server" Text="修复" />
<asp:HyperLink ID="TopicMode" runat="server" Text="专题" />
<a href="ValviNixPostings.aspx?Action=CopyPost&ForumID=<%= Server.UrlEncode(Request.QueryString.Get("ForumID")) %>&TopicID=<%= Server.UrlEncode(Request.QueryString.Get("TopicID")) %>">复制</a>
</td></tr></table>
