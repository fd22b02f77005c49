// The skin's top menu, from the variables that ValviNixTop writes before it (UserID, Master):
// a member sees his name (from the IxneTro cookie) and his links, a guest the log-in and sign-up links;
// everyone the search, member list and help links.
(function () {
  var m = document.getElementById('ValviNixMenu'), n = /ValviNixUserName=([^&;]*)/.exec(document.cookie);
  if (!m) return;
  m.innerHTML = UserID > 0
    ? '<a href="ValviNixUserModify.aspx">修改资料</a> | <a href="ValviNixSmsList.aspx">短消息</a> | <a href="ValviNixFriendList.aspx">好友</a> | <a href="ValviNixLogOut.aspx">退出</a>' + (Master ? ' | <a href="ValviNix_Login.aspx">管理</a>' : '')
    : '<a href="ValviNixLogin.aspx">登录</a> | <a href="ValviNixUserReg.aspx">注册</a>';
  m.innerHTML += ' | <a href="ValviNixSearch.aspx">搜索</a> | <a href="ValviNixTopList.aspx">会员列表</a> | <a href="ValviNixHelp.aspx">帮助</a>';
  if (UserID > 0 && n) m.insertBefore(document.createTextNode(decodeURIComponent(n[1].replace(/\+/g, ' ')) + '：'), m.firstChild);
})();
