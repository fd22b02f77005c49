<%@ Control %>
<%@ Register TagPrefix="uc" TagName="SplitPage" Src="~/Controls/ValviNixSplitPage.ascx" %>
<table width="100%" border="0"><tr>
<td><asp:Literal ID="TopicMode" runat="server" /></td>
<td align="right"><a href="ValviNixNewPost.aspx?ForumID=<%= Server.UrlEncode(Request.QueryString.Get("ForumID")) %>">发表新主题</a> <a href="ValviNixNewVote.aspx?ForumID=<%= Server.UrlEncode(Request.QueryString.Get("ForumID")) %>">发起新投票</a></td>
</tr></table>
<table width="100%" border="1" cellpadding="3">
<tr><th>主题</th><th>作者</th><th>回复/阅读</th><th>状态</th><th>最后发表</th></tr>
<asp:Repeater ID="ValviNixTopicList" runat="server" EnableViewState="False"><ItemTemplate>
<tr><td><a href="ValviNixShowPost.aspx?ForumID=<%# DataBinder.Eval(Container.DataItem, "ForumID") %>&TopicID=<%# DataBinder.Eval(Container.DataItem, "TopicID") %>"><%# DataBinder.Eval(Container.DataItem, "Title") %></a> <%# DataBinder.Eval(Container.DataItem, "PageList") %></td>
<td><a href="ValviNixShowUser.aspx?UserName=<%# DataBinder.Eval(Container.DataItem, "TopicAuthor") %>"><%# DataBinder.Eval(Container.DataItem, "TopicAuthor") %></a><br><%# DataBinder.Eval(Container.DataItem, "PublicTime") %></td>
<td><%# DataBinder.Eval(Container.DataItem, "ReplyCount") %>/<%# DataBinder.Eval(Container.DataItem, "ReadCount") %></td>
<td>固顶:<%# DataBinder.Eval(Container.DataItem, "IsTop") %> 精华:<%# DataBinder.Eval(Container.DataItem, "IsBest") %> 锁定:<%# DataBinder.Eval(Container.DataItem, "IsLocked") %> 投票:<%# DataBinder.Eval(Container.DataItem, "IsVote") %></td>
<td><a href="ValviNixShowPost.aspx?<%# DataBinder.Eval(Container.DataItem, "LastPostInfo_LastUrl") %>"><%# DataBinder.Eval(Container.DataItem, "LastPostInfo_Date") %></a><br><%# DataBinder.Eval(Container.DataItem, "LastPostInfo_Author") %></td></tr>
</ItemTemplate></asp:Repeater>
</table>
<uc:SplitPage ID="MyValviNixSplitPage" runat="server" />
