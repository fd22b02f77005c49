<%@ Control %>
<table border="1" cellpadding="3" width="100%">
<tr><th colspan="8" align="left"><asp:Literal ID="MessageShow" runat="server" Text="{$Message$}（会员总数 {$UserCount$}，帖子总数 {$PostCount$}）" />
<asp:DropDownList ID="DROrders" runat="server" onchange="location='ValviNixTopList.aspx?Orders='+this.value"><asp:ListItem Value="1">发帖排行</asp:ListItem><asp:ListItem Value="2">新会员</asp:ListItem><asp:ListItem Value="3">富翁</asp:ListItem><asp:ListItem Value="4">所有会员</asp:ListItem><asp:ListItem Value="5">管理团队</asp:ListItem></asp:DropDownList>
<a href="ValviNixTopList.aspx?Orders=1">发帖排行</a> | <a href="ValviNixTopList.aspx?Orders=2">新会员</a> | <a href="ValviNixTopList.aspx?Orders=3">富翁</a> | <a href="ValviNixTopList.aspx?Orders=4">所有会员</a> | <a href="ValviNixTopList.aspx?Orders=5">管理团队</a></th></tr>
<tr><th>会员</th><th>等级</th><th>邮箱</th><th>OICQ</th><th>主页</th><th>发帖</th><th>金钱</th><th>注册时间</th></tr>
<asp:Repeater ID="ValviNixTopList" runat="server" EnableViewState="False"><ItemTemplate>
<tr><td><a href="ValviNixShowUser.aspx?UserName=<%# HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "UserName")) %>"><%# HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "UserName")) %></a></td>
<td><%# HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "UserGradeName")) %></td><td><%# HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "UserEmail")) %></td>
<td><%# HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "UserOICQ")) %></td><td><%# HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "HomePage")) %></td>
<td><%# DataBinder.Eval(Container.DataItem, "UserTopicNum") %></td><td><%# DataBinder.Eval(Container.DataItem, "UserMoney") %></td>
<td><%# DataBinder.Eval(Container.DataItem, "UserRegTime") %></td></tr>
</ItemTemplate></asp:Repeater>
</table>
