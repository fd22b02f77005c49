<%@ Control %>
<table>
<tr><th colspan="2">批量移动</th></tr>
<tr><td>从 <ValviNix:ValviNixJumpForum runat="server" IsJump="False" Name="OldForumID" NoDefault="True" /> 到 <ValviNix:ValviNixJumpForum runat="server" IsJump="False" Name="NewForumID" NoDefault="True" /></td><td>移动 <asp:TextBox id="TimeLimited" runat="server" Columns="4" /> 天前的帖子 <asp:Button id="Submit_TimeLimited" runat="server" Text="移动" /></td></tr>
<tr><td>从 <ValviNix:ValviNixJumpForum runat="server" IsJump="False" Name="OldForumID1" NoDefault="True" /> 到 <ValviNix:ValviNixJumpForum runat="server" IsJump="False" Name="NewForumID1" NoDefault="True" /></td><td>移动用户 <asp:TextBox id="UserName" runat="server" /> 的帖子 <asp:Button id="Submit_UserName" runat="server" Text="移动" /></td></tr>
</table>
