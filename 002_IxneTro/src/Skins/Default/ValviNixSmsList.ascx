<%@ Control %>
<a href="ValviNixSms.aspx">写短消息</a> | <a href="ValviNixSmsList.aspx?Action=InBox">收件箱</a> | <a href="ValviNixSmsList.aspx?Action=OutBox">草稿箱</a> | <a href="ValviNixSmsList.aspx?Action=IsSend">已发送</a> | <a href="ValviNixSmsList.aspx?Action=Recycle">垃圾箱</a> | <a href="ValviNixFriendList.aspx?FGroupID=1">好友</a>
<table border="1" cellpadding="3" width="100%">
<tr><th>选择</th><th>发件人</th><th>收件人</th><th>标题</th><th>内容</th><th>时间</th><th>已读</th></tr>
<asp:Repeater ID="ValviNixSmsList" runat="server"><ItemTemplate>
<tr><td><input type="checkbox" name="ID" value="<%# DataBinder.Eval(Container.DataItem, "SmsID") %>"></td>
<td><a href="ValviNixShowUser.aspx?UserName=<%# HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "Author")) %>"><%# HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "Author")) %></a></td>
<td><a href="ValviNixShowUser.aspx?UserName=<%# HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "Incept")) %>"><%# HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "Incept")) %></a></td>
<td><%# HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "SmsTitle")) %></td><td><%# HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "SmsContent")) %></td>
<td><%# DataBinder.Eval(Container.DataItem, "SendTime") %></td><td><%# DataBinder.Eval(Container.DataItem, "IsRead") %></td></tr>
</ItemTemplate></asp:Repeater>
<tr><td colspan="7" align="center"><asp:Button ID="Submit_Del" runat="server" /> <asp:Button ID="Submit_DelAll" runat="server" /></td></tr>
</table>
