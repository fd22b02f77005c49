<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNix_Forum" %>
<html>
<head><title><asp:Literal id="LitForum_Name" runat="server" /> 版面管理</title></head>
<body>
<p><a href="ValviNix_Forum.aspx">版面列表</a> | <a href="ValviNix_Forum.aspx?ActionType=Add">添加分类或版面</a> | <a href="ValviNix_Forum.aspx?ActionType=ClassOrders">分类排序</a></p>
<form id="Form1" runat="server">
<asp:Table id="TableForumList" runat="server" />
<table id="TableAddForum" runat="server">
<tr><th colspan="2">添加分类或版面</th></tr>
<tr><td>名称</td><td><input type="text" name="NewForumName"></td></tr>
<tr><td>介绍</td><td><input type="text" name="NewForumReadme"></td></tr>
<tr><td>所属分类</td><td><ValviNix:ValviNixJumpForum runat="server" IsJump="False" DefaultText="作为新分类" /></td></tr>
<tr><td>模板</td><td><ValviNix:ValviNixSkinList runat="server" Name="NewSkinID" /></td></tr>
<tr><td>图片</td><td><input type="text" name="NewForumPic"></td></tr>
<tr><td colspan="2"><asp:Button id="Submit_AddForum" runat="server" Text="添加" /></td></tr>
</table>
<table id="TableEdit" runat="server">
<tr><th colspan="2">版面基本设置</th></tr>
<tr><td>名称</td><td><asp:TextBox id="EditForumName" runat="server" /></td></tr>
<tr><td>介绍</td><td><asp:TextBox id="EditForumReadme" runat="server" /></td></tr>
<tr><td>所属分类</td><td><ValviNix:ValviNixJumpForum id="MyEditValviNixJumpForum" runat="server" IsJump="False" Name="EditParentID" DefaultText="作为新分类" /></td></tr>
<tr><td>模板</td><td><ValviNix:ValviNixSkinList id="MyEditValviNixSkinList" runat="server" Name="EditSkinID" /></td></tr>
<tr><td>图片</td><td><asp:TextBox id="EditForumPic" runat="server" /></td></tr>
<tr><td colspan="2"><asp:Button id="Button1" runat="server" Text="保存" /></td></tr>
</table>
<asp:Table id="TableClassOrder" runat="server">
<asp:TableRow><asp:TableHeaderCell>分类</asp:TableHeaderCell><asp:TableHeaderCell>序号 <input type="submit" value="保存排序"></asp:TableHeaderCell></asp:TableRow>
</asp:Table>
<asp:Table id="TableForumOrders" runat="server">
<asp:TableRow><asp:TableHeaderCell><asp:Literal id="LitForumOrders" runat="server" /> 的版面排序</asp:TableHeaderCell><asp:TableHeaderCell><input type="submit" value="保存排序"></asp:TableHeaderCell></asp:TableRow>
</asp:Table>
</form>
</body>
</html>
