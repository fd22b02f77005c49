<%@ Control %>
<asp:Repeater id="ValviNixError" runat="server">
<HeaderTemplate><b>操作失败</b><ul></HeaderTemplate>
<ItemTemplate><li><%# DataBinder.Eval(Container.DataItem, "Message") %></li></ItemTemplate>
<FooterTemplate></ul><a href="ValviNix_Main.aspx?Action=Main">返回管理首页</a></FooterTemplate>
</asp:Repeater>
