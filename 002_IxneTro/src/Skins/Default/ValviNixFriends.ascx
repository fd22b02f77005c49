<%@ Control %>
<a href="ValviNixFriendList.aspx?FGroupID=1">我的好友</a> | <a href="ValviNixFriendList.aspx?FGroupID=2">陌生人</a> | <a href="ValviNixFriendList.aspx?FGroupID=3">黑名单</a> | <a href="ValviNixSms.aspx">写短消息</a> | <a href="ValviNixSmsList.aspx?Action=InBox">收件箱</a> | <a href="ValviNixSmsList.aspx?Action=OutBox">草稿箱</a> | <a href="ValviNixSmsList.aspx?Action=IsSend">已发送</a> | <a href="ValviNixSmsList.aspx?Action=Recycle">垃圾箱</a> | <a href="ValviNixFriendList.aspx?FGroupID=1">好友</a>
<table border="1" cellpadding="3" width="100%">
<tr><th>会员</th><th>分组</th><th>邮箱</th><th>主页</th><th>OICQ</th><th>加入时间</th><th>短消息</th></tr>
<asp:Repeater ID="ValviNixFriends" runat="server"><ItemTemplate>
<tr><td><a href="ValviNixShowUser.aspx?UserName=<%# HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "FriendName")) %>"><%# HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "FriendName")) %></a></td>
<td><%# HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "FGroupName")) %></td><td><%# HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "UserEmail")) %></td>
<td><%# HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "HomePage")) %></td><td><%# HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "UserOICQ")) %></td>
<td><%# DataBinder.Eval(Container.DataItem, "PassedTime") %></td><td><a href="ValviNixSms.aspx">写短消息</a></td></tr>
</ItemTemplate></asp:Repeater>
</table>
