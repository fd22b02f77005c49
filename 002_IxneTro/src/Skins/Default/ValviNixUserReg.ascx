<%@ Control %>
<table id="TabAgree" border="1" cellpadding="4" align="center" width="600"><tr><th>注册协议</th></tr>
<tr><td><asp:Literal ID="RegText" runat="server" /></td></tr>
<tr><td align="center"><input type="button" value="我同意" onclick="ShowRegTable()"> <a href="IxneTro.aspx">不同意</a></td></tr></table>
<table id="TabReg" style="display:none" border="1" cellpadding="4" align="center"><tr><th colspan="2">注册资料</th></tr>
<tr><td>用户名</td><td><input name="UserName" maxlength="20"></td></tr>
<tr><td>密码（6-14位）</td><td><asp:TextBox ID="UserPassword" runat="server" TextMode="Password" /></td></tr>
<tr><td>确认密码</td><td><asp:TextBox ID="UserChkPassword" runat="server" TextMode="Password" /></td></tr>
<tr><td>性别</td><td><select name="UserSex"><option value="1">男</option><option value="0">女</option></select></td></tr>
<tr><td>密码提示问题</td><td><input name="UserQuestion" maxlength="14"></td></tr>
<tr><td>问题答案</td><td><input name="UserAnswer" maxlength="14"></td></tr>
<tr><td>Email</td><td><input name="UserEmail"></td></tr>
<tr><td>头像</td><td><select name="UserFace"><option value="Images/Face/1.gif">头像一</option><option value="Images/Face/2.gif">头像二</option></select></td></tr>
<tr><td colspan="2"><asp:CheckBox ID="IsGoToAdv" runat="server" Text="注册后填写详细资料" /></td></tr>
<tr><td colspan="2" align="center"><asp:Button ID="Submit_Reg" runat="server" Text="注册" /></td></tr></table>
