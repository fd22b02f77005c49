<%@ Control %>
<table border="1">
<tr><th colspan="2">论坛资料</th></tr>
<tr><td>用户名</td><td><asp:TextBox id="UserName" runat="server" /></td></tr>
<tr><td>新密码（不改请留空）</td><td><asp:TextBox id="UserPassword" runat="server" /><input type="hidden" id="UserHPassword" runat="server"></td></tr>
<tr><td>用户组</td><td><ValviNix:ValviNixUserGroups id="MyValviNixUserGroups" runat="server" IsGrade="True" /></td></tr>
<tr><td>等级</td><td><ValviNix:ValviNixUserGrades id="MyValviNixUserGrades" runat="server" /> 图片 <asp:TextBox id="UserGradePic" runat="server" /></td></tr>
<tr><td>帖子 / 被删 / 精华</td><td><asp:TextBox id="UserTopicNum" runat="server" Columns="5" /> <asp:TextBox id="UserDelTopic" runat="server" Columns="5" /> <asp:TextBox id="UserBestTopic" runat="server" Columns="5" /></td></tr>
<tr><td>金钱 / 经验</td><td><asp:TextBox id="UserMoney" runat="server" Columns="8" /> <asp:TextBox id="UserExperience" runat="server" Columns="8" /></td></tr>
<tr><td>注册时间 / 最后登录</td><td><asp:TextBox id="UserRegTime" runat="server" /> <asp:TextBox id="UserLastLogin" runat="server" /></td></tr>
<tr><td>状态</td><td><asp:RadioButtonList id="UserIsLocked" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">正常</asp:ListItem><asp:ListItem Value="1">锁定</asp:ListItem><asp:ListItem Value="2">屏蔽</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>VIP / 到期</td><td><asp:RadioButtonList id="UserIsVIP" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList> <asp:TextBox id="UserVIPOver" runat="server" /></td></tr>
<tr><th colspan="2">基本资料</th></tr>
<tr><td>性别</td><td><asp:RadioButtonList id="UserSex" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">女</asp:ListItem><asp:ListItem Value="1">男</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>密码问题 / 答案</td><td><asp:TextBox id="UserQuestion" runat="server" /> <asp:TextBox id="UserAnswer" runat="server" /><input type="hidden" id="UserHAnswer" runat="server"></td></tr>
<tr><td>头衔</td><td><asp:TextBox id="UserTitle" runat="server" /></td></tr>
<tr><td>头像 / 宽 / 高</td><td><asp:TextBox id="UserFace" runat="server" /> <asp:Image id="ImgUserFace" runat="server" /> <asp:TextBox id="FaceWidth" runat="server" Columns="3" /> <asp:TextBox id="FaceHeight" runat="server" Columns="3" /></td></tr>
<tr><td>生日</td><td><asp:TextBox id="UserBirthday" runat="server" /></td></tr>
<tr><td>门派</td><td><ValviNix:ValviNixUserClass id="UserClassName" runat="server" /></td></tr>
<tr><td>邮箱 / 主页</td><td><asp:TextBox id="UserEmail" runat="server" /> <asp:TextBox id="HomePage" runat="server" /></td></tr>
<tr><td>OICQ / ICQ / MSN</td><td><asp:TextBox id="UserOICQ" runat="server" /> <asp:TextBox id="UserICQ" runat="server" /> <asp:TextBox id="UserMSN" runat="server" /></td></tr>
<tr><td>签名</td><td><asp:TextBox id="UserSign" runat="server" TextMode="MultiLine" /></td></tr>
<tr><td>详细资料</td><td><asp:RadioButtonList id="UserIsOpen" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="1">公开</asp:ListItem><asp:ListItem Value="0">保密</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>真实姓名 / 国家 / 省份 / 城市</td><td><asp:TextBox id="UserInfo0" runat="server" /> <asp:TextBox id="UserInfo1" runat="server" /> <asp:TextBox id="UserInfo2" runat="server" /> <asp:TextBox id="UserInfo3" runat="server" /></td></tr>
<tr><td>电话 / 地址</td><td><asp:TextBox id="UserInfo4" runat="server" /> <asp:TextBox id="UserInfo5" runat="server" /></td></tr>
<tr><td>性别 / 婚姻 / 生肖</td><td><asp:DropDownList id="UserInfo6" runat="server"><asp:ListItem Value="">保密</asp:ListItem><asp:ListItem>男</asp:ListItem><asp:ListItem>女</asp:ListItem></asp:DropDownList> <asp:DropDownList id="UserInfo7" runat="server"><asp:ListItem Value="">保密</asp:ListItem><asp:ListItem>未婚</asp:ListItem><asp:ListItem>已婚</asp:ListItem></asp:DropDownList> <asp:DropDownList id="UserInfo8" runat="server"><asp:ListItem Value="">保密</asp:ListItem><asp:ListItem>鼠</asp:ListItem><asp:ListItem>牛</asp:ListItem><asp:ListItem>虎</asp:ListItem><asp:ListItem>兔</asp:ListItem><asp:ListItem>龙</asp:ListItem><asp:ListItem>蛇</asp:ListItem><asp:ListItem>马</asp:ListItem><asp:ListItem>羊</asp:ListItem><asp:ListItem>猴</asp:ListItem><asp:ListItem>鸡</asp:ListItem><asp:ListItem>狗</asp:ListItem><asp:ListItem>猪</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>年收入 / 教育 / 喜欢的版面</td><td><asp:DropDownList id="UserInfo9" runat="server"><asp:ListItem Value="">保密</asp:ListItem><asp:ListItem>5万以下</asp:ListItem><asp:ListItem>5万以上</asp:ListItem></asp:DropDownList> <asp:DropDownList id="UserInfo10" runat="server"><asp:ListItem Value="">保密</asp:ListItem><asp:ListItem>中学</asp:ListItem><asp:ListItem>大学</asp:ListItem><asp:ListItem>研究生</asp:ListItem></asp:DropDownList> <asp:DropDownList id="UserInfo11" runat="server"><asp:ListItem Value="">保密</asp:ListItem><asp:ListItem>默认版面</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>毕业学校</td><td><asp:TextBox id="UserInfo12" runat="server" /></td></tr>
<tr><td>工作行业</td><td><asp:CheckBoxList id="UserInfo13" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem>计算机</asp:ListItem><asp:ListItem>教育</asp:ListItem><asp:ListItem>商业</asp:ListItem><asp:ListItem>其他</asp:ListItem></asp:CheckBoxList></td></tr>
<tr><td>自我介绍</td><td><asp:TextBox id="UserInfo14" runat="server" TextMode="MultiLine" /></td></tr>
<tr><td colspan="2"><asp:Button id="Submit_Update" runat="server" Text="修改资料" /></td></tr>
</table>
