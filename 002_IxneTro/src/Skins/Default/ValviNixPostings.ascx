<%@ Control %>
<%@ Register TagPrefix="uc" TagName="TopicMode" Src="~/Controls/ValviNixTopicMode.ascx" %>
<table width="100%" border="1" cellpadding="3">
<tr><th colspan="2" align="left"><asp:Literal ID="ActionName" runat="server" /></th></tr>
<tr><td>专题</td><td><uc:TopicMode ID="TopicMode" runat="server" Visible="False" DefaultText="不设专题" />
<ValviNix:ValviNixMoveTopic ID="MyMoveTopic" runat="server" Visible="False"><ValviNixItem>移动到：<ValviNix:ValviNixJumpForum runat="server" IsJump="False" Name="ForumID" NoDefault="True" /></ValviNixItem></ValviNix:ValviNixMoveTopic>
<ValviNix:ValviNixTopTopic ID="MyValviNixTopTopic" runat="server" Visible="False"><ValviNixItem><asp:CheckBox ID="IsZTop" runat="server" Text="总固顶" /><br></ValviNixItem></ValviNix:ValviNixTopTopic></td></tr>
<tr><td>操作原因</td><td><asp:DropDownList ID="Title" runat="server"><asp:ListItem Value="">自定义</asp:ListItem><asp:ListItem Value="好文章">好文章</asp:ListItem><asp:ListItem Value="有用的资源">有用的资源</asp:ListItem><asp:ListItem Value="违反版规">违反版规</asp:ListItem><asp:ListItem Value="重复发帖">重复发帖</asp:ListItem></asp:DropDownList>
<asp:TextBox ID="Content" runat="server" Columns="40" /></td></tr>
<tr><td>用户操作</td><td><asp:DropDownList ID="UserAction" runat="server"><asp:ListItem Value="0">不操作金钱和经验</asp:ListItem><asp:ListItem Value="1">增加</asp:ListItem><asp:ListItem Value="2">减少</asp:ListItem></asp:DropDownList>
金钱 <asp:TextBox ID="UserMoney" runat="server" Columns="5" /> 经验 <asp:TextBox ID="UserExperience" runat="server" Columns="5" /></td></tr>
<tr><td>短消息通知</td><td><asp:CheckBox ID="IsSms" runat="server" Text="通知作者" /> <asp:TextBox ID="SmsContent" runat="server" Columns="40" /></td></tr>
<tr><td></td><td><asp:Button ID="Submit" runat="server" Text="确 定" /></td></tr>
</table>
