<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNix_Setting" %>
<html>
<head><title>论坛基本设置</title></head>
<body>
<form id="Form1" runat="server">
<table id="TableSetting" runat="server">
<tr><th colspan="2">论坛基本设置</th></tr>
<tr><td>论坛名称</td><td><asp:TextBox id="Default_Info0" runat="server" /></td></tr>
<tr><td>论坛地址</td><td><asp:TextBox id="Default_Info1" runat="server" /></td></tr>
<tr><td>网站名称</td><td><asp:TextBox id="Default_Info2" runat="server" /></td></tr>
<tr><td>网站地址</td><td><asp:TextBox id="Default_Info3" runat="server" /></td></tr>
<tr><td>论坛Logo</td><td><asp:TextBox id="Default_Info4" runat="server" /></td></tr>
<tr><td>管理员Email</td><td><asp:TextBox id="Default_Info5" runat="server" /></td></tr>
<tr><td>邮件服务器</td><td><asp:TextBox id="Default_Info6" runat="server" /></td></tr>
<tr><td>邮件用户名</td><td><asp:TextBox id="Default_Info7" runat="server" /></td></tr>
<tr><td>邮件密码</td><td><asp:TextBox id="Default_Info8" runat="server" /></td></tr>
<tr><td>备用</td><td><asp:TextBox id="Default_Info9" runat="server" /></td></tr>
<tr><td>0. 超级版主可做版主操作</td><td><asp:RadioButtonList id="Default_Setting0" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>1. 设置</td><td><asp:DropDownList id="Default_Setting1" runat="server"><asp:ListItem Value="1">1</asp:ListItem><asp:ListItem Value="2">2</asp:ListItem><asp:ListItem Value="0">0</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>2. 按开放时间开放论坛</td><td><asp:RadioButtonList id="Default_Setting2" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>3. 开放时间（时|时|时|时）</td><td><asp:TextBox id="Default_Setting3" runat="server" /></td></tr>
<tr><td>4. 设置</td><td><asp:DropDownList id="Default_Setting4" runat="server"><asp:ListItem Value="1">1</asp:ListItem><asp:ListItem Value="2">2</asp:ListItem><asp:ListItem Value="0">0</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>5. 允许新用户注册</td><td><asp:RadioButtonList id="Default_Setting5" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>6. 用户名最短</td><td><asp:TextBox id="Default_Setting6" runat="server" /></td></tr>
<tr><td>7. 用户名最长</td><td><asp:TextBox id="Default_Setting7" runat="server" /></td></tr>
<tr><td>8. 两次注册间隔（秒）</td><td><asp:TextBox id="Default_Setting8" runat="server" /></td></tr>
<tr><td>9. 同一Email只能注册一次</td><td><asp:RadioButtonList id="Default_Setting9" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>10. 注册后用Email通知密码</td><td><asp:RadioButtonList id="Default_Setting10" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>11. 新用户需审核</td><td><asp:RadioButtonList id="Default_Setting11" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>12. 注册后发欢迎短信</td><td><asp:RadioButtonList id="Default_Setting12" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>13. 设置</td><td><asp:RadioButtonList id="Default_Setting13" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>14. 设置</td><td><asp:TextBox id="Default_Setting14" runat="server" /></td></tr>
<tr><td>15. 设置</td><td><asp:TextBox id="Default_Setting15" runat="server" /></td></tr>
<tr><td>16. 显示页面执行时间</td><td><asp:RadioButtonList id="Default_Setting16" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>17. 禁止注册的Email（用|分隔）</td><td><asp:TextBox id="Default_Setting17" runat="server" /></td></tr>
<tr><td>18. 发送邮件</td><td><asp:DropDownList id="Default_Setting18" runat="server"><asp:ListItem Value="0">不发送</asp:ListItem><asp:ListItem Value="1">ValviNixMail</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>19. 设置</td><td><asp:RadioButtonList id="Default_Setting19" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>20. 设置</td><td><asp:TextBox id="Default_Setting20" runat="server" /></td></tr>
<tr><td>21. 设置</td><td><asp:RadioButtonList id="Default_Setting21" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>22. 设置</td><td><asp:TextBox id="Default_Setting22" runat="server" /></td></tr>
<tr><td>23. 头像最大宽度</td><td><asp:TextBox id="Default_Setting23" runat="server" /></td></tr>
<tr><td>24. 头像最大高度</td><td><asp:TextBox id="Default_Setting24" runat="server" /></td></tr>
<tr><td>25. 设置</td><td><asp:TextBox id="Default_Setting25" runat="server" /></td></tr>
<tr><td>26. 设置</td><td><asp:RadioButtonList id="Default_Setting26" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>27. 设置</td><td><asp:RadioButtonList id="Default_Setting27" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>28. 设置</td><td><asp:RadioButtonList id="Default_Setting28" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>29. 允许自定义头衔</td><td><asp:RadioButtonList id="Default_Setting29" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>30. 头衔最长</td><td><asp:TextBox id="Default_Setting30" runat="server" /></td></tr>
<tr><td>31. 设置</td><td><asp:TextBox id="Default_Setting31" runat="server" /></td></tr>
<tr><td>32. 每页显示条数</td><td><asp:TextBox id="Default_Setting32" runat="server" /></td></tr>
<tr><td>33. 热门主题浏览数</td><td><asp:TextBox id="Default_Setting33" runat="server" /></td></tr>
<tr><td>34. 设置</td><td><asp:TextBox id="Default_Setting34" runat="server" /></td></tr>
<tr><td>35. 设置</td><td><asp:RadioButtonList id="Default_Setting35" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>36. 最多在线人数（0为不限）</td><td><asp:TextBox id="Default_Setting36" runat="server" /></td></tr>
<tr><td>37. 在线超时（分钟）</td><td><asp:TextBox id="Default_Setting37" runat="server" /></td></tr>
<tr><td>38. 自定义头衔需发帖数</td><td><asp:TextBox id="Default_Setting38" runat="server" /></td></tr>
<tr><td>39. 在线列表显示IP</td><td><asp:RadioButtonList id="Default_Setting39" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>40. 设置</td><td><asp:RadioButtonList id="Default_Setting40" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>41. 在线列表显示位置</td><td><asp:RadioButtonList id="Default_Setting41" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>42. 在线列表显示时间</td><td><asp:RadioButtonList id="Default_Setting42" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>43. 在线列表显示浏览器</td><td><asp:RadioButtonList id="Default_Setting43" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>44. 显示在线列表</td><td><asp:RadioButtonList id="Default_Setting44" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>45. 显示在线用户</td><td><asp:RadioButtonList id="Default_Setting45" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>46. 设置</td><td><asp:TextBox id="Default_Setting46" runat="server" /></td></tr>
<tr><td>47. 搜索最多页数</td><td><asp:TextBox id="Default_Setting47" runat="server" /></td></tr>
<tr><td>48. 热门主题天数</td><td><asp:TextBox id="Default_Setting48" runat="server" /></td></tr>
<tr><td>49. 建站日期</td><td><asp:TextBox id="Default_Setting49" runat="server" /></td></tr>
<tr><td>用户数</td><td><asp:TextBox id="UserCount" runat="server" /></td></tr>
<tr><td>主题数</td><td><asp:TextBox id="TopicCount" runat="server" /></td></tr>
<tr><td>帖子数</td><td><asp:TextBox id="PostCount" runat="server" /></td></tr>
<tr><td>最高日帖数</td><td><asp:TextBox id="MaxPostCount" runat="server" /></td></tr>
<tr><td>最高在线</td><td><asp:TextBox id="MaxOnline" runat="server" /></td></tr>
<tr><td>最高在线时间</td><td><asp:TextBox id="MaxOnlineDate" runat="server" /></td></tr>
<tr><td>暂停开放时的提示</td><td><asp:TextBox id="Default_ForumStop" runat="server" Columns="60" /></td></tr>
<tr><td>版权信息</td><td><asp:TextBox id="Default_Copyright" runat="server" Columns="60" /></td></tr>
<tr><td></td><td><input type="submit" value="保存设置"></td></tr>
</table>
</form>
</body>
</html>
