<%@ Control %>
<table>
<tr><th>更新论坛版面数据（主题、帖子、今日帖子）</th></tr>
<tr><td><asp:Button id="Submit_UpdateForum" runat="server" Text="更新版面数据" /> <asp:Button id="Submit_UpdateAll" runat="server" Text="更新全部数据" /></td></tr>
</table>
