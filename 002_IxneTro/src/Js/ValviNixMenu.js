// The skin's top menu, from the variables that ValviNixTop writes before it (UserID, Master):
// a member sees his name (from the IxneTro cookie) and his links, a guest the log-in and sign-up links.
(function () {
  var m = document.getElementById('ValviNixMenu'), n = /ValviNixUserName=([^&;]*)/.exec(document.cookie);
  if (!m) return;
  m.innerHTML = UserID > 0
    ? '<a href="ValviNixUserModify.aspx">修改资料</a> | <a href="ValviNixSmsList.aspx">短消息</a> | <a href="ValviNixLogOut.aspx">退出</a>' + (Master ? ' | <a href="ValviNix_Login.aspx">管理</a>' : '')
    : '<a href="ValviNixLogin.aspx">登录</a> | <a href="ValviNixUserReg.aspx">注册</a>';
  if (UserID > 0 && n) m.insertBefore(document.createTextNode(decodeURIComponent(n[1].replace(/\+/g, ' ')) + '：'), m.firstChild);
})();
