<%@ Control %>
<p><b>帖子数据</b>：把帖子从一个数据表转移到另一个数据表。默认数据表在 <a href="ValviNix_PostData.aspx?Action=DefaultTable">默认数据表</a> 设置。</p>
