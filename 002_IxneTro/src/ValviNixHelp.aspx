<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNixHelp" %>
<ValviNix:ValviNixHeader ID="MyValviNixHeader" runat="server" Template="ValviNixHeader.ascx" />
<form id="Form1" runat="server">
<ValviNix:ValviNixTop ID="MyValviNixTop" runat="server" Template="ValviNixTop.ascx" />
<ValviNix:ValviNixForumNav ID="MyValviNixForumNav" runat="server" />
<ValviNix:ValviNixMessage ID="MyValviNixMessage" runat="server" />
<table border="1" cellpadding="4" width="100%"><tr><th align="left">论坛帮助</th></tr><tr><td>
<b>注册与登录</b>：在<a href="ValviNixUserReg.aspx">注册页</a>注册后，用<a href="ValviNixLogin.aspx">登录页</a>登录。<br>
<b>个人资料</b>：登录后在<a href="ValviNixUserModify.aspx">修改资料</a>里改邮箱、签名等，改资料要填旧密码；点会员名可看他的资料。<br>
<b>短消息</b>：<a href="ValviNixSms.aspx">写短消息</a>给一个或多个会员（用英文逗号分开）；在<a href="ValviNixSmsList.aspx?Action=InBox">收件箱</a>、<a href="ValviNixSmsList.aspx?Action=OutBox">草稿箱</a>、<a href="ValviNixSmsList.aspx?Action=IsSend">已发送</a>和<a href="ValviNixSmsList.aspx?Action=Recycle">垃圾箱</a>里查看和删除。只收好友短消息的会员不收陌生人的短消息。<br>
<b>好友</b>：<a href="ValviNixFriendList.aspx?FGroupID=1">我的好友</a>、<a href="ValviNixFriendList.aspx?FGroupID=2">陌生人</a>、<a href="ValviNixFriendList.aspx?FGroupID=3">黑名单</a>。<br>
<b>搜索</b>：<a href="ValviNixSearch.aspx">论坛搜索</a>可按作者、标题或内容查找，关键字长4到20个字。<br>
<b>会员列表</b>：<a href="ValviNixTopList.aspx?Orders=1">发帖排行</a>、<a href="ValviNixTopList.aspx?Orders=2">新会员</a>、<a href="ValviNixTopList.aspx?Orders=3">富翁</a>、<a href="ValviNixTopList.aspx?Orders=4">所有会员</a>、<a href="ValviNixTopList.aspx?Orders=5">管理团队</a>。<br>
<b>其他</b>：<a href="ValviNixPermission.aspx">论坛权限说明</a>，<a href="ValviNixEvent.aspx">论坛事件</a>。
</td></tr></table>
</form>
<ValviNix:ValviNixFooter ID="MyValviNixFooter" runat="server" />
