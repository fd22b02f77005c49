<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNix_ForumSetting" %>
<html>
<head><title>版面设置</title></head>
<body>
<p><a href="ValviNix_Forum.aspx">版面列表</a></p>
<form id="Form1" runat="server">
<ValviNix:ValviNixForumMaster id="MyValviNixForumMaster" runat="server" />
<ValviNix:ValviNixAddForumMaster id="MyValviNixAddForumMaster" runat="server" />
<table id="TableForumSetting" runat="server">
<tr><th colspan="2"><asp:Literal id="LitForumName" runat="server" /> 高级设置</th></tr>
<tr><td>0. 作为分类（不列主题）</td><td><asp:RadioButtonList id="Forum_Setting0" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>1. 认证版面</td><td><asp:RadioButtonList id="Forum_Setting1" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>2. 设置</td><td><asp:RadioButtonList id="Forum_Setting2" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>3. 设置</td><td><asp:RadioButtonList id="Forum_Setting3" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">0</asp:ListItem><asp:ListItem Value="1">1</asp:ListItem><asp:ListItem Value="2">2</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>4. 设置</td><td><asp:RadioButtonList id="Forum_Setting4" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>5. 设置</td><td><asp:RadioButtonList id="Forum_Setting5" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>6. 锁定版面</td><td><asp:RadioButtonList id="Forum_Setting6" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>7. 设置</td><td><asp:RadioButtonList id="Forum_Setting7" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>8. 设置</td><td><asp:TextBox id="Forum_Setting8" runat="server" /></td></tr>
<tr><td>9. 版面最多在线人数</td><td><asp:TextBox id="Forum_Setting9" runat="server" /></td></tr>
<tr><td>10. 每页主题数</td><td><asp:TextBox id="Forum_Setting10" runat="server" /></td></tr>
<tr><td>11. 每页帖子数</td><td><asp:TextBox id="Forum_Setting11" runat="server" /></td></tr>
<tr><td>12. 设置（分钟）</td><td><asp:DropDownList id="Forum_Setting12" runat="server"><asp:ListItem Value="0">0</asp:ListItem><asp:ListItem Value="5">5</asp:ListItem><asp:ListItem Value="15">15</asp:ListItem><asp:ListItem Value="30">30</asp:ListItem><asp:ListItem Value="60">60</asp:ListItem><asp:ListItem Value="120">120</asp:ListItem><asp:ListItem Value="180">180</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>13. 设置</td><td><asp:DropDownList id="Forum_Setting13" runat="server"><asp:ListItem Value="0">0</asp:ListItem><asp:ListItem Value="1">1</asp:ListItem><asp:ListItem Value="2">2</asp:ListItem><asp:ListItem Value="3">3</asp:ListItem><asp:ListItem Value="4">4</asp:ListItem><asp:ListItem Value="5">5</asp:ListItem></asp:DropDownList></td></tr>
<tr><td>14. 标题最长（字）</td><td><asp:TextBox id="Forum_Setting14" runat="server" /></td></tr>
<tr><td>15. 设置</td><td><asp:RadioButtonList id="Forum_Setting15" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>16. 设置</td><td><asp:TextBox id="Forum_Setting16" runat="server" /></td></tr>
<tr><td>17. 设置</td><td><asp:RadioButtonList id="Forum_Setting17" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>18. 设置</td><td><asp:RadioButtonList id="Forum_Setting18" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>19. 设置</td><td><asp:RadioButtonList id="Forum_Setting19" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>20. 帖子最长（字节）</td><td><asp:TextBox id="Forum_Setting20" runat="server" /></td></tr>
<tr><td>21. 设置</td><td><asp:TextBox id="Forum_Setting21" runat="server" /></td></tr>
<tr><td>22. 设置</td><td><asp:TextBox id="Forum_Setting22" runat="server" /></td></tr>
<tr><td>23. 发帖间隔（秒）</td><td><asp:TextBox id="Forum_Setting23" runat="server" /></td></tr>
<tr><td>24. 设置</td><td><asp:TextBox id="Forum_Setting24" runat="server" /></td></tr>
<tr><td>25. 设置</td><td><asp:TextBox id="Forum_Setting25" runat="server" /></td></tr>
<tr><td>26. 设置</td><td><asp:TextBox id="Forum_Setting26" runat="server" /></td></tr>
<tr><td>27. 发帖后转到</td><td><asp:RadioButtonList id="Forum_Setting27" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="1">论坛首页</asp:ListItem><asp:ListItem Value="2">所在版面</asp:ListItem><asp:ListItem Value="3">所发帖子</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>28-30. 专题</td><td><asp:Table id="TableForumTopic" runat="server">
<asp:TableRow><asp:TableCell ColumnSpan="6">每行一个专题；名称留空即删除该专题</asp:TableCell></asp:TableRow>
<asp:TableRow><asp:TableCell ColumnSpan="6">添加专题：</asp:TableCell></asp:TableRow>
<asp:TableRow><asp:TableCell>专题名称</asp:TableCell><asp:TableCell><input type="text" name="ForumTopic"></asp:TableCell><asp:TableCell>专题图片</asp:TableCell><asp:TableCell><input type="text" name="TopicPic"></asp:TableCell><asp:TableCell>专题标识</asp:TableCell><asp:TableCell><input type="text" name="TopicModeID"></asp:TableCell></asp:TableRow>
</asp:Table></td></tr>
<tr><td>31. 设置</td><td><asp:RadioButtonList id="Forum_Setting31" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>32. 设置</td><td><asp:RadioButtonList id="Forum_Setting32" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>33. 设置</td><td><asp:RadioButtonList id="Forum_Setting33" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>34. 设置</td><td><asp:RadioButtonList id="Forum_Setting34" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>35. 设置</td><td><asp:RadioButtonList id="Forum_Setting35" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>36. 设置</td><td><asp:RadioButtonList id="Forum_Setting36" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>37. 设置</td><td><asp:RadioButtonList id="Forum_Setting37" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>38. 设置</td><td><asp:RadioButtonList id="Forum_Setting38" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>39. 设置</td><td><asp:RadioButtonList id="Forum_Setting39" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>40. 设置</td><td><asp:RadioButtonList id="Forum_Setting40" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>41. 设置</td><td><asp:TextBox id="Forum_Setting41" runat="server" /></td></tr>
<tr><td colspan="2"><input type="submit" value="保存"></td></tr>
</table>
</form>
</body>
</html>
