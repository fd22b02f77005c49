<%@ Control %>
<a href="ValviNixSms.aspx">写短消息</a> | <a href="ValviNixSmsList.aspx?Action=InBox">收件箱</a> | <a href="ValviNixSmsList.aspx?Action=OutBox">草稿箱</a> | <a href="ValviNixSmsList.aspx?Action=IsSend">已发送</a> | <a href="ValviNixSmsList.aspx?Action=Recycle">垃圾箱</a> | <a href="ValviNixFriendList.aspx?FGroupID=1">好友</a>
<table border="1" cellpadding="3" width="100%">
<tr><th colspan="2" align="left">写短消息</th></tr>
<tr><td>收件人</td><td><asp:TextBox ID="Incept" runat="server" Columns="40" /> <ValviNix:ValviNixFriendList ID="MyValviNixFriendList" runat="server" DefaultText="选择好友" /> 多个收件人用英文逗号分开</td></tr>
<tr><td>标题</td><td><asp:TextBox ID="Title" runat="server" Columns="50" /></td></tr>
<tr><td>内容</td><td><asp:TextBox ID="Content" runat="server" TextMode="MultiLine" Rows="6" Columns="60" /></td></tr>
<tr><td colspan="2" align="center"><asp:Button ID="Submit_Send" runat="server" Text="发送" /> <asp:Button ID="Submit_Save" runat="server" Text="存为草稿" /></td></tr>
</table>
