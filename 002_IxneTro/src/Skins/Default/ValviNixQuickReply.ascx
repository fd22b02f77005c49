<%@ Control %>
<table width="100%" border="1" cellpadding="3">
<tr><th colspan="2" align="left"><asp:Literal ID="LitActionName" runat="server" /> <asp:Literal ID="UserName" runat="server" /></th></tr>
<tr><td>标题</td><td><asp:TextBox ID="Title" runat="server" Columns="60" /><input type="hidden" name="Expression" value="1.gif"><input type="hidden" name="UpFileRename" value=""></td></tr>
<tr><td>内容</td><td><ValviNixEditors:ValviNixEditor ID="MyValviNixEditor" runat="server" /></td></tr>
<tr><td></td><td><asp:CheckBox ID="IsSign" runat="server" Text="显示签名" Checked="True" /> <asp:Button ID="Submit_Post" runat="server" Text="回 复" /></td></tr>
</table>
