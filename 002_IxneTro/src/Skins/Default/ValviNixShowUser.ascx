<%@ Control %>
<table border="1" cellpadding="3" width="100%">
<tr><th colspan="4" align="left">会员资料　<a href="ValviNixSms.aspx">发短消息</a> | <a href="ValviNixTopList.aspx?Orders=4">会员列表</a></th></tr>
<tr><td>性别</td><td><asp:Literal ID="UserSex" runat="server" /></td><td>生日</td><td><asp:Literal ID="UserBirthday" runat="server" /></td></tr>
<tr><td>邮箱</td><td><asp:Literal ID="UserEmail" runat="server" /></td><td>主页</td><td><asp:Literal ID="HomePage" runat="server" /></td></tr>
<tr><td>OICQ</td><td><asp:Literal ID="UserOICQ" runat="server" /></td><td>ICQ / MSN</td><td><asp:Literal ID="UserICQ" runat="server" /> / <asp:Literal ID="UserMSN" runat="server" /></td></tr>
<tr><td>等级</td><td><asp:Literal ID="UserGradeName" runat="server" /></td><td>门派</td><td><asp:Literal ID="UserClassName" runat="server" /></td></tr>
<tr><td>发帖数</td><td><asp:Literal ID="UserPostNum" runat="server" /></td><td>精华帖</td><td><asp:Literal ID="UserBestTopic" runat="server" /></td></tr>
<tr><td>被删帖</td><td><asp:Literal ID="UserDelNum" runat="server" />（<asp:Literal ID="UserDelCount" runat="server" />）</td><td>登录次数</td><td><asp:Literal ID="UserLoginNum" runat="server" /></td></tr>
<tr><td>金钱</td><td><asp:Literal ID="UserMoney" runat="server" />（总计 <asp:Literal ID="UserMoneyCount" runat="server" />）</td><td>经验</td><td><asp:Literal ID="UserExperience" runat="server" /></td></tr>
<tr><td>注册时间</td><td><asp:Literal ID="UserRegTime" runat="server" /></td><td>最后登录</td><td><asp:Literal ID="UserLastLogin" runat="server" /></td></tr>
<tr><th colspan="4" align="left">详细资料</th></tr>
<tr><td>真实姓名</td><td><asp:Literal ID="UserInfo0" runat="server" /></td><td>国家</td><td><asp:Literal ID="UserInfo1" runat="server" /></td></tr>
<tr><td>省份</td><td><asp:Literal ID="UserInfo2" runat="server" /></td><td>城市</td><td><asp:Literal ID="UserInfo3" runat="server" /></td></tr>
<tr><td>电话</td><td><asp:Literal ID="UserInfo4" runat="server" /></td><td>地址</td><td><asp:Literal ID="UserInfo5" runat="server" /></td></tr>
<tr><td>性别</td><td><asp:Literal ID="UserInfo6" runat="server" /></td><td>婚姻状况</td><td><asp:Literal ID="UserInfo7" runat="server" /></td></tr>
<tr><td>生肖</td><td><asp:Literal ID="UserInfo8" runat="server" /></td><td>年收入</td><td><asp:Literal ID="UserInfo9" runat="server" /></td></tr>
<tr><td>教育程度</td><td><asp:Literal ID="UserInfo10" runat="server" /></td><td>喜欢的版面</td><td><asp:Literal ID="UserInfo11" runat="server" /></td></tr>
<tr><td>毕业学校</td><td><asp:Literal ID="UserInfo12" runat="server" /></td><td>工作行业</td><td><asp:Literal ID="UserInfo13" runat="server" /></td></tr>
<tr><td>自我介绍</td><td colspan="3"><asp:Literal ID="UserInfo14" runat="server" /></td></tr>
</table>
