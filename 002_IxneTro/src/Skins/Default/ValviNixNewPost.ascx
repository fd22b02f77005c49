<%@ Control %>
<%@ Register TagPrefix="uc" TagName="TopicMode" Src="~/Controls/ValviNixTopicMode.ascx" %>
<table width="100%" border="1" cellpadding="3">
<tr><th colspan="2" align="left"><asp:Literal ID="LitActionName" runat="server" /></th></tr>
<tr><td>用户名</td><td><asp:Literal ID="UserName" runat="server" /></td></tr>
<tr><td>主题</td><td><uc:TopicMode ID="TopicMode" runat="server" DefaultText="普通" />
<asp:DropDownList ID="TopicType" runat="server"><asp:ListItem Value="0">普通</asp:ListItem><asp:ListItem Value="1">红色</asp:ListItem><asp:ListItem Value="2">蓝色</asp:ListItem><asp:ListItem Value="3">绿色</asp:ListItem></asp:DropDownList>
<asp:TextBox ID="Title" runat="server" Columns="60" /></td></tr>
<tr><td>表情</td><td><input type="radio" name="Expression" value="1.gif" checked>1 <input type="radio" name="Expression" value="2.gif">2 <input type="radio" name="Expression" value="3.gif">3</td></tr>
<tr id="votetr1" style="display:none"><td>投票项目<br>（每行一项，最多 <asp:Literal ID="LitVoteOption" runat="server" /> 项）</td><td><textarea name="VoteContent" rows="6" cols="60"></textarea></td></tr>
<tr id="votetr2" style="display:none"><td>投票设置</td><td><select name="VoteType"><option value="0">单选</option><option value="1">多选</option></select>
有效期 <select name="TimeOut"><option value="0">不限</option><option value="1">一天</option><option value="7">一周</option><option value="30">一月</option></select>
投票者发帖数至少 <input name="UserPostCount" size="4" value="0"> 金钱 <input name="UserMoney" size="4" value="0"> 经验 <input name="UserExperience" size="4" value="0"></td></tr>
<tr><td>内容</td><td><ValviNixEditors:ValviNixEditor ID="MyValviNixEditor" runat="server" /><br>
<iframe src="ValviNixPostUpLoad.aspx?ForumID=<%= Server.UrlEncode(Request.QueryString.Get("ForumID")) %>" width="100%" height="50" frameborder="0" scrolling="no"></iframe>
<input type="hidden" name="UpFileRename" value=""></td></tr>
<tr><td>选项</td><td><asp:CheckBox ID="IsSign" runat="server" Text="显示签名" Checked="True" />
<asp:RadioButtonList ID="IsEmail" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0" Selected="True">回复不通知</asp:ListItem><asp:ListItem Value="1">回复邮件通知</asp:ListItem></asp:RadioButtonList>
<asp:CheckBoxList ID="TopicAction" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">锁定</asp:ListItem><asp:ListItem Value="1">固顶</asp:ListItem><asp:ListItem Value="2">总固顶</asp:ListItem></asp:CheckBoxList></td></tr>
<tr><td></td><td><asp:Button ID="Submit_Post" runat="server" Text="发 表" /></td></tr>
</table>
