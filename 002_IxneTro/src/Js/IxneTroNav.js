// The navigation line that ValviNixForumNav leaves to this script: the site, then the boards down to
// this one (pagetype 1) or the page's own title and address (pagetype 2), as links.
(function () {
  var p = IxneTroNavClassList.split(','), s = '<a href="IxneTro.aspx">' + p[0].split('$||$')[0].split('@#')[0] + '</a>';
  for (var i = 1; i < p.length; i++) {
    var f = p[i].split('$||$')[0].split('@#');
    s += ' → <a href="' + (pagetype == 2 ? f[1] : 'ValviNixTopicList.aspx?ForumID=' + f[1]) + '">' + f[0] + '</a>';
  }
  document.write('<nobr>' + s + '</nobr>');
})();
