<%@ Control %>
<table border="1" cellpadding="3" width="100%">
<tr><th colspan="2" align="left">论坛搜索</th></tr>
<tr><td>关键字（4到20个字）</td><td><input type="text" name="keyword" size="30" maxlength="50"></td></tr>
<tr><td>搜索方式</td><td><select name="sType"><option value="2">按标题或内容</option><option value="1">按作者</option></select>
按标题或内容时：<select name="pSearch"><option value="1">搜索标题</option><option value="2">搜索内容</option></select>
按作者时：<select name="nSearch"><option value="1">作者的主题</option><option value="2">作者的回复</option><option value="3">作者的所有帖子</option></select></td></tr>
<tr><td>数据表</td><td><ValviNix:ValviNixLists ID="MyValviNixLists" runat="server" DefaultText="请选择数据表" /></td></tr>
<tr><td>时间</td><td><select name="SearchDate"><option value="0">全部</option><option value="1">一天内</option><option value="7">一周内</option><option value="30">一月内</option><option value="365">一年内</option></select></td></tr>
<tr><td>版面</td><td><ValviNix:ValviNixJumpForum ID="MyValviNixJumpForum" runat="server" IsJump="False" Name="ForumID" DefaultText="所有版面" /></td></tr>
<tr><td colspan="2" align="center"><input type="submit" value="搜索"></td></tr>
<tr><td colspan="2">快速查看：<a href="ValviNixSearch.aspx?sType=3">最新主题</a> | <a href="ValviNixSearch.aspx?sType=4">热门主题</a> | <a href="ValviNixSearch.aspx?sType=6">精华帖子</a> | <a href="ValviNixSearch.aspx?sType=5&s=0">我发表的有回复的主题</a> | <a href="ValviNixSearch.aspx?sType=5&s=1">我回复过的主题</a></td></tr>
</table>
