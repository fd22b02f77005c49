<%@ Control %>
<%@ Register TagPrefix="uc" TagName="SplitPage2" Src="~/Controls/ValviNixSplitPage2.ascx" %>
<table width="100%" border="0"><tr><td><uc:SplitPage2 ID="MyValviNixSplitPage" runat="server" /></td>
<td align="right"><a href="ValviNixNewPost.aspx?ForumID=<%= Server.UrlEncode(Request.QueryString.Get("ForumID")) %>">发表新主题</a> <a href="ValviNixReply.aspx?ForumID=<%= Server.UrlEncode(Request.QueryString.Get("ForumID")) %>&TopicID=<%= Server.UrlEncode(Request.QueryString.Get("TopicID")) %>">回复主题</a></td></tr></table>
<table width="100%" border="1" cellpadding="3">
<tr><th align="left">主题：<asp:Literal ID="ShowTitle" runat="server" /> （<ValviNix:ValviNixCommon ID="MyValviNixCommon" runat="server" Text="阅读 {$ReadCount$} 次" OldText="{$ReadCount$}" />）</th></tr>
<tr><td><ValviNix:ValviNixShowVote ID="MyValviNixShowVote" runat="server" Template="ValviNixShowVote.ascx" ControlName="ValviNixShowVote" /></td></tr>
<asp:Repeater ID="ValviNixShowPost" runat="server"><ItemTemplate>
<tr><td><a name="<%# DataBinder.Eval(Container.DataItem, "PostID") %>"></a>
<a href="ValviNixShowUser.aspx?UserName=<%# DataBinder.Eval(Container.DataItem, "UserName") %>"><%# DataBinder.Eval(Container.DataItem, "UserName") %></a>（<%# DataBinder.Eval(Container.DataItem, "UserGroup") %>，金钱 <%# DataBinder.Eval(Container.DataItem, "UserMoney") %>，经验 <%# DataBinder.Eval(Container.DataItem, "UserExperience") %>）
发表于 <%# DataBinder.Eval(Container.DataItem, "PublicTime") %>：<b><%# HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "Topic")) %></b>
<div><%# DataBinder.Eval(Container.DataItem, "Content") %></div>
<div><%# DataBinder.Eval(Container.DataItem, "UserSign") %></div>
<a href="ValviNixReply.aspx?ForumID=<%# DataBinder.Eval(Container.DataItem, "ForumID") %>&TopicID=<%# DataBinder.Eval(Container.DataItem, "RootID") %>&ReplyID=<%# DataBinder.Eval(Container.DataItem, "PostID") %>">回复</a>
<a href="ValviNixReply.aspx?ForumID=<%# DataBinder.Eval(Container.DataItem, "ForumID") %>&TopicID=<%# DataBinder.Eval(Container.DataItem, "RootID") %>&ReplyID=<%# DataBinder.Eval(Container.DataItem, "PostID") %>&Action=Quote">引用</a>
<a href="ValviNixEditPost.aspx?ForumID=<%# DataBinder.Eval(Container.DataItem, "ForumID") %>&TopicID=<%# DataBinder.Eval(Container.DataItem, "RootID") %>&ReplyID=<%# DataBinder.Eval(Container.DataItem, "PostID") %>">编辑</a>
</td></tr>
</ItemTemplate></asp:Repeater>
</table>
<uc:SplitPage2 ID="MyValviNixSplitPage2" runat="server" />
