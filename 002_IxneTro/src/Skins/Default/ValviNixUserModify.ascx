<%@ Control %>
<table border="1" cellpadding="3" width="100%">
<tr><th colspan="2" align="left">基本资料</th></tr>
<tr><td>旧密码（必填）</td><td><input type="password" name="UserOldPassword"></td></tr>
<tr><td>新密码（不改请留空）</td><td><asp:TextBox ID="UserPassword" runat="server" TextMode="Password" /></td></tr>
<tr><td>性别</td><td><asp:RadioButtonList ID="UserSex" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">女</asp:ListItem><asp:ListItem Value="1">男</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>密码问题</td><td><asp:TextBox ID="UserQuestion" runat="server" /></td></tr>
<tr><td>密码答案</td><td><asp:TextBox ID="UserAnswer" runat="server" /><input type="hidden" id="UserHAnswer" runat="server"></td></tr>
<tr><td>头衔</td><td><asp:TextBox ID="UserTitle" runat="server" /></td></tr>
<tr><td>头像</td><td><asp:TextBox ID="UserFace" runat="server" /> <asp:Image ID="ImgUserFace" runat="server" /> 宽 <asp:TextBox ID="FaceWidth" runat="server" Columns="3" /> 高 <asp:TextBox ID="FaceHeight" runat="server" Columns="3" /></td></tr>
<tr><td>生日</td><td><asp:TextBox ID="UserBirthday" runat="server" /></td></tr>
<tr><td>门派</td><td><ValviNix:ValviNixUserClass ID="UserClassName" runat="server" /></td></tr>
<tr><th colspan="2" align="left">联系方式</th></tr>
<tr><td>邮箱</td><td><asp:TextBox ID="UserEmail" runat="server" /></td></tr>
<tr><td>主页</td><td><asp:TextBox ID="HomePage" runat="server" /></td></tr>
<tr><td>OICQ / ICQ / MSN</td><td><asp:TextBox ID="UserOICQ" runat="server" /> <asp:TextBox ID="UserICQ" runat="server" /> <asp:TextBox ID="UserMSN" runat="server" /></td></tr>
<tr><td>签名</td><td><asp:TextBox ID="UserSign" runat="server" TextMode="MultiLine" Rows="3" Columns="50" /></td></tr>
<tr><td>公开详细资料</td><td><asp:RadioButtonList ID="UserIsOpen" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="1">公开</asp:ListItem><asp:ListItem Value="0">保密</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><th colspan="2" align="left">详细资料</th></tr>
<tr><td>真实姓名</td><td><asp:TextBox ID="UserInfo0" runat="server" /></td></tr>
<tr><td>国家 / 省份 / 城市</td><td><asp:TextBox ID="UserInfo1" runat="server" /> <asp:TextBox ID="UserInfo2" runat="server" /> <asp:TextBox ID="UserInfo3" runat="server" /></td></tr>
<tr><td>电话 / 地址</td><td><asp:TextBox ID="UserInfo4" runat="server" /> <asp:TextBox ID="UserInfo5" runat="server" /></td></tr>
<tr><td>性别</td><td><asp:DropDownList ID="UserInfo6" runat="server"><asp:ListItem Value="">保密</asp:ListItem><asp:ListItem>男</asp:ListItem><asp:ListItem>女</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>婚姻状况</td><td><asp:DropDownList ID="UserInfo7" runat="server"><asp:ListItem Value="">保密</asp:ListItem><asp:ListItem>未婚</asp:ListItem><asp:ListItem>已婚</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>生肖</td><td><asp:DropDownList ID="UserInfo8" runat="server"><asp:ListItem Value="">保密</asp:ListItem><asp:ListItem>鼠</asp:ListItem><asp:ListItem>牛</asp:ListItem><asp:ListItem>虎</asp:ListItem><asp:ListItem>兔</asp:ListItem><asp:ListItem>龙</asp:ListItem><asp:ListItem>蛇</asp:ListItem><asp:ListItem>马</asp:ListItem><asp:ListItem>羊</asp:ListItem><asp:ListItem>猴</asp:ListItem><asp:ListItem>鸡</asp:ListItem><asp:ListItem>狗</asp:ListItem><asp:ListItem>猪</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>年收入</td><td><asp:DropDownList ID="UserInfo9" runat="server"><asp:ListItem Value="">保密</asp:ListItem><asp:ListItem>5万以下</asp:ListItem><asp:ListItem>5万以上</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>教育程度</td><td><asp:DropDownList ID="UserInfo10" runat="server"><asp:ListItem Value="">保密</asp:ListItem><asp:ListItem>中学</asp:ListItem><asp:ListItem>大学</asp:ListItem><asp:ListItem>研究生</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>喜欢的版面</td><td><asp:DropDownList ID="UserInfo11" runat="server"><asp:ListItem Value="">保密</asp:ListItem><asp:ListItem>默认版面</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>毕业学校</td><td><asp:TextBox ID="UserInfo12" runat="server" /></td></tr>
<tr><td>工作行业</td><td><asp:CheckBoxList ID="UserInfo13" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem>计算机</asp:ListItem><asp:ListItem>教育</asp:ListItem><asp:ListItem>商业</asp:ListItem><asp:ListItem>其他</asp:ListItem></asp:CheckBoxList></td></tr>
<tr><td>自我介绍</td><td><asp:TextBox ID="UserInfo14" runat="server" TextMode="MultiLine" Rows="3" Columns="50" /></td></tr>
<tr><td colspan="2" align="center"><asp:Button ID="Submit_Update" runat="server" Text="修改资料" /></td></tr>
</table>
