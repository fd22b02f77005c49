<%@ Control %>
<table width="100%" border="1" cellpadding="3"><tr><th align="left">在线情况</th></tr><tr><td>
<ValviNix:ValviNixOnline ID="MyValviNixOnline" runat="server" Visible="False" Text="目前论坛共有 {$AllOnline$} 人在线，其中会员 {$UserOnline$} 人，游客 {$GuestOnline$} 人。最高在线 {$MaxOnline$} 人（{$MaxOnlineDate$}）。" />
</td></tr></table>
