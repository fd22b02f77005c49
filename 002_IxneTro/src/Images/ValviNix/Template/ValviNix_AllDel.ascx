<%@ Control %>
<table>
<tr><th colspan="2">批量删除</th></tr>
<tr><td>删除 <ValviNix:ValviNixJumpForum runat="server" IsJump="False" Name="ForumID" DefaultText="所有版面" /> 中</td><td><asp:TextBox id="TimeLimited" runat="server" Columns="4" /> 天前的帖子 <asp:Button id="Submit_TimeLimited" runat="server" Text="删除" /></td></tr>
<tr><td>删除 <ValviNix:ValviNixJumpForum runat="server" IsJump="False" Name="ForumID1" DefaultText="所有版面" /> 中</td><td><asp:TextBox id="NoReply" runat="server" Columns="4" /> 天前没有回复的主题 <asp:Button id="Submit_NoReply" runat="server" Text="删除" /></td></tr>
<tr><td>删除 <ValviNix:ValviNixJumpForum runat="server" IsJump="False" Name="ForumID2" DefaultText="所有版面" /> 中</td><td>用户 <asp:TextBox id="UserName" runat="server" /> 的帖子 <asp:Button id="Submit_UserName" runat="server" Text="删除" /></td></tr>
<tr><td>删除用户</td><td><asp:DropDownList id="NoLogin" runat="server"><asp:ListItem>30</asp:ListItem><asp:ListItem>90</asp:ListItem><asp:ListItem>180</asp:ListItem><asp:ListItem>365</asp:ListItem></asp:DropDownList> 天内没有登录的用户 <asp:Button id="Submit_NoLogin" runat="server" Text="删除" /></td></tr>
</table>
