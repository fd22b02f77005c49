<%@ Control %>
<table>
<tr><th colspan="2"><asp:Literal id="ShowAction" runat="server" Text="添加快捷方式" /></th></tr>
<tr><td>名称</td><td><asp:TextBox id="QuickName" runat="server" /></td></tr>
<tr><td>地址</td><td><asp:TextBox id="QuickUrl" runat="server" /></td></tr>
<tr><td>图片</td><td><asp:TextBox id="QuickPic" runat="server" /></td></tr>
<tr><td>图片宽度</td><td><asp:TextBox id="PicWidth" runat="server" /></td></tr>
<tr><td>图片高度</td><td><asp:TextBox id="PicHeight" runat="server" /></td></tr>
<tr><td>说明</td><td><asp:TextBox id="QuickTitle" runat="server" /></td></tr>
<tr><td colspan="2"><asp:Button id="Submit" runat="server" Text="提交" /></td></tr>
</table>
