<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNixOnline" %>
<html>
<head><meta http-equiv="Content-Type" content="text/html; charset=utf-8"></head>
<body>
<script type="text/javascript">
// The online list that the page's script hands over: one entry per visitor, fields split by ^&%&,
// shown in the page that holds this frame, above the frame.
var piclist = [], Strings = [], nowbodarid, myid, Count, pageCount, PageSize, page, Selectlist, shownow = 0;
function reshow(n) { shownow = n; }
function esc(t) { return t.replace(/&/g, '&amp;').replace(/</g, '&lt;').replace(/"/g, '&quot;'); }
function showonlist(s) {
  var rows = s.split('@#^|@'), h = '<b>' + Strings[0] + '</b>：';
  for (var i = 0; i < rows.length - 1; i++) {
    var f = rows[i].split('^&%&').map(esc);
    h += ' <span title="' + Strings[5] + f[1] + ' ' + Strings[6] + f[2] + ' ' + Strings[7] + f[3] + '">' + (f[0] == '客人' ? f[0] : '<a href="ValviNixShowUser.aspx?UserName=' + encodeURIComponent(f[0]) + '" target="_top">' + f[0] + '</a>') + '</span>';
  }
  var d = parent.document, e = d.getElementById('ValviNixOnlineList'), fr = d.getElementsByName('OnlineHiddenFrame')[0];
  if (!e && fr) { e = d.createElement('div'); e.id = 'ValviNixOnlineList'; fr.parentNode.insertBefore(e, fr); }
  if (e) e.innerHTML = h;
}
</script>
<form id="Form1" runat="server"></form>
</body>
</html>
