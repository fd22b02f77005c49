Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Boards and posts: the topic list, reading a thread, new topics and polls, replies and quotes,
''' editing, attachments and the moderators' actions, driven as a browser would.
''' </summary>
Public Class PostTests
    ''' <summary>A browser logged in as a member registered for the test.</summary>
    Private Shared Function Member() As Browser
        Dim B As New Browser
        ' Register's returned user name is dropped here; ModeratorRepairCountsTheReplies calls
        ' Register itself because it needs that name for the bulk delete.
        FrontDoorTests.Register(B, "secret12")
        Return B
    End Function

    ''' <summary>Posts a topic (or, with PostPage ValviNixNewVote.aspx, a poll) on board 2; returns its TopicID.</summary>
    Public Shared Function NewTopic(ByVal B As Browser, ByVal Title As String, ByVal Content As String, Optional ByVal PostPage As String = "ValviNixNewPost.aspx", Optional ByVal VoteContent As String = "") As String
        Dim Path As String = PostPage & "?ForumID=2"
        ' The form is fetched before it is posted, as every Post in these tests is preceded by a
        ' GetPage of the same path.
        B.GetPage(Path)
        ' Expression, VoteType and TimeOut are sent with fixed values, and an empty VoteContent
        ' makes a plain topic. "发 表" is the submit button's label, sent as the button's value.
        B.Post(Path, "Title", Title, "MyValviNixEditor", Content, "Expression", "1.gif", "VoteContent", VoteContent, "VoteType", "0", "TimeOut", "0", "Submit_Post", "发 表")
        ' The ID is the first "TopicID=digits&" in the page after posting. When the post is
        ' refused there is no match, and the result is "", so refusal tests check B.Page instead.
        Return Regex.Match(B.Page, "TopicID=(\d+)&").Groups(1).Value
    End Function

    ''' <summary>Opens a moderation form for the topic and submits it with the fields given.</summary>
    Private Shared Function Moderate(ByVal B As Browser, ByVal Action As String, ByVal TopicID As String, ByVal ParamArray Fields() As String) As String
        Dim Path As String = "ValviNixPostings.aspx?Action=" & Action & "&ForumID=2&TopicID=" & TopicID
        ' A page without a UserAction field is a refusal or a result rather than the form, so it
        ' is returned as it is and callers assert on its message.
        If Not B.GetPage(Path).Contains("UserAction") Then Return B.Page
        ' These defaults are overridden or extended by the name/value pairs in Fields. For
        ' example, AwardTopic with "UserAction","1","UserMoney","7","UserExperience","4" changes
        ' UserAction to 1 and adds two fields.
        Dim Values As New Dictionary(Of String, String) From {{"Title", ""}, {"Content", "test"}, {"UserAction", "0"}, {"Submit", "确 定"}}
        ' Fields must hold name and value pairs; an odd count fails at Fields(I + 1).
        For I As Integer = 0 To Fields.Length - 1 Step 2
            Values(Fields(I)) = Fields(I + 1)
        Next
        ' Post takes names and values alternating in one flat array, the same shape NewTopic
        ' passes inline.
        Dim All As New List(Of String)
        For Each Field As KeyValuePair(Of String, String) In Values
            All.Add(Field.Key) : All.Add(Field.Value)
        Next
        Return B.Post(Path, All.ToArray())
    End Function

    ''' <summary>Sends a file through the upload frame's form, as its file input and button post it.</summary>
    Private Shared Function Upload(ByVal B As Browser, ByVal FileName As String, ByVal Data() As Byte) As String
        Dim Path As String = "ValviNixPostUpLoad.aspx?ForumID=2"
        ' The upload page is loaded first so that its hidden inputs can be copied into the
        ' multipart body.
        B.GetPage(Path)
        ' A fresh GUID in the boundary keeps the boundary string from turning up in the file data.
        Dim Boundary As String = "----b" & Guid.NewGuid().ToString("N")
        Dim Head As New StringBuilder
        ' The pattern needs the attributes in the order type, name, id, value. Values are
        ' HTML-decoded because the page writes them encoded.
        For Each M As Match In Regex.Matches(B.Page, "<input type=""hidden"" name=""([^""]*)"" id=""[^""]*"" value=""([^""]*)""")
            Head.Append("--" & Boundary & vbCrLf & "Content-Disposition: form-data; name=""" & M.Groups(1).Value & """" & vbCrLf & vbCrLf & Web.HttpUtility.HtmlDecode(M.Groups(2).Value) & vbCrLf)
        Next
        ' This part posts the upload button under its field name with the value "upload", as a
        ' browser click would.
        Head.Append("--" & Boundary & vbCrLf & "Content-Disposition: form-data; name=""MyElsaFen$ctl02""" & vbCrLf & vbCrLf & "upload" & vbCrLf)
        ' The file name is sent as given, and its extension is what the server judges: page.aspx
        ' is refused while notes.txt is accepted.
        Head.Append("--" & Boundary & vbCrLf & "Content-Disposition: form-data; name=""MyElsaFen$ctl01""; filename=""" & FileName & """" & vbCrLf & "Content-Type: application/octet-stream" & vbCrLf & vbCrLf)
        ' The head is encoded to UTF-8 separately and the raw bytes are appended after it, so
        ' binary data is never passed through a text encoding.
        Dim Body As New List(Of Byte)(Encoding.UTF8.GetBytes(Head.ToString()))
        Body.AddRange(Data)
        ' The closing delimiter is the boundary followed by "--".
        Body.AddRange(Encoding.UTF8.GetBytes(vbCrLf & "--" & Boundary & "--" & vbCrLf))
        ' The request is built here and handed to B.Send with the multipart content type that
        ' names the boundary.
        Return B.Send(CType(WebRequest.Create(Browser.BaseUrl & Path), HttpWebRequest), Body.ToArray(), "multipart/form-data; boundary=" & Boundary)
    End Function

    <Fact>
    Public Sub TopicListShowsTheBoardsTopicsAndRefusesGuestsOnACertifiedBoard()
        Dim B As Browser = Member()
        ' Eight hex characters mark this run's topics so the assertions find them among topics
        ' made by other tests.
        Dim Mark As String = Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim First As String = NewTopic(B, "List one " & Mark, "first")
        Dim Page As String = B.GetPage("ValviNixTopicList.aspx?ForumID=2")
        Assert.Contains("ValviNixNewPost.aspx?ForumID=2", Page)
        Assert.Contains("ValviNixNewVote.aspx?ForumID=2", Page)
        Assert.Contains("ValviNixShowPost.aspx?ForumID=2&TopicID=" & First & """>List one " & Mark, Page)
        ' The topic count must be a number of at least 1.
        Assert.Matches("主题数<b>[1-9]\d*</b>", Page)
        ' Topics are added until the list no longer reads page 1 of 1, so a second page exists to
        ' navigate to.
        Do While Page.Contains("页次：<b>1</b>/<b>1</b>页")
            NewTopic(B, "List more " & Mark, "more")
            Page = B.GetPage("ValviNixTopicList.aspx?ForumID=2")
        Loop
        ' The board lists the topics of one second oldest first: after a second, the topics that later tests make come
        ' before these on its first page.
        Threading.Thread.Sleep(1000)
        ' The first topic link on page 2 is taken from the query-string route.
        Dim Second As String = Regex.Match(B.GetPage("ValviNixTopicList.aspx?ForumID=2&Page=2"), "TopicID=\d+"">").Value
        B.GetPage("ValviNixTopicList.aspx?ForumID=2")
        ' Posting the page-jump form with Page=2 must show that same topic, so both routes give
        ' the same page.
        Assert.Contains(Second, B.Post("ValviNixTopicList.aspx?ForumID=2", "Page", "2", "submit", "Go"))
        ' Board 3 is certified: a guest and a freshly registered member both get the refusal.
        Assert.Contains("本论坛为认证论坛", New Browser().GetPage("ValviNixTopicList.aspx?ForumID=3"))
        Assert.Contains("本论坛为认证论坛", B.GetPage("ValviNixTopicList.aspx?ForumID=3"))
    End Sub

    <Fact>
    Public Sub ThreadShowsUbbAsHtmlAndAMemberRepliesInTheQuickBox()
        Dim B As Browser = Member()
        ' The title carries <, > and & so the thread page has to escape it, while the UBB tags in
        ' the content must become HTML.
        Dim Topic As String = NewTopic(B, "Thread <b> & topic", "Some [b]bold[/b] and [i]slanted[/i] words")
        Dim Path As String = "ValviNixShowPost.aspx?ForumID=2&TopicID=" & Topic
        Dim Page As String = B.GetPage(Path)
        Assert.Contains("<b>Thread &lt;b&gt; &amp; topic</b>", Page)
        Assert.Contains("Some <b>bold</b> and <i>slanted</i> words", Page)
        ' The lock link is rendered for a plain member. The moderation test shows the action
        ' itself being refused.
        Assert.Contains("ValviNixPostings.aspx?Action=LockTopic&amp;ForumID=2&amp;TopicID=" & Topic, Page)
        Assert.Contains("快速回复", Page)
        Assert.DoesNotContain("快速回复", New Browser().GetPage(Path))
        ' B's last page is still this thread, because the guest check used a new Browser, so the
        ' quick-reply form is posted from it with an empty title.
        B.Post(Path, "Title", "", "MyValviNixEditor", "a quick [u]answer[/u]", "Submit_Post", "回 复")
        Assert.Contains("你发表的帖子", B.Page)
        Page = B.GetPage(Path)
        Assert.Contains("a quick <u>answer</u>", Page)
        ' Two posts means the topic plus the quick reply.
        Assert.Contains("本主题帖数<b>2，</b>", Page)
    End Sub

    <Fact>
    Public Sub NewTopicRefusesEmptyFieldsAndGuests()
        Dim B As Browser = Member()
        ' A title of a single space counts as empty, and both messages come back in one response.
        NewTopic(B, " ", "")
        Assert.Contains("帖子主题不能为空。", B.Page)
        Assert.Contains("帖子内容不能为空，请输入帖子内容。", B.Page)
        Assert.Contains("你没有在本论坛发布新主题的权限", New Browser().GetPage("ValviNixNewPost.aspx?ForumID=2"))
        ' Without ForumID the page reports bad parameters instead of a permission error.
        Assert.Contains("请指定正确的参数。", B.GetPage("ValviNixNewPost.aspx"))
    End Sub

    <Fact>
    Public Sub NewPollShowsItsOptionsAndNeedsSome()
        Dim B As Browser = Member()
        ' Options are sent one per line, separated by CRLF.
        Dim Topic As String = NewTopic(B, "Which colour", "Pick one", "ValviNixNewVote.aspx", "Red" & vbCrLf & "Green" & vbCrLf & "Blue")
        Dim Page As String = B.GetPage("ValviNixShowPost.aspx?ForumID=2&TopicID=" & Topic)
        ' The options must appear in the order given, each with 0 votes.
        Assert.Matches("Red</td><td>0 票[\s\S]*Green</td><td>0 票[\s\S]*Blue</td><td>0 票", Page)
        ' The board allows ten options; the lines past the tenth are left out.
        Topic = NewTopic(B, "Which number", "Pick one", "ValviNixNewVote.aspx", String.Join(vbCrLf, Enumerable.Range(1, 12).Select(Function(N) "N" & N)))
        Page = B.GetPage("ValviNixShowPost.aspx?ForumID=2&TopicID=" & Topic)
        Assert.Contains("N10</td>", Page)
        Assert.DoesNotContain("N11</td>", Page)
        ' A poll with no option lines is refused.
        NewTopic(B, "No options", "none", "ValviNixNewVote.aspx", "")
        Assert.Contains("投票内容不能为空，请输入投票内容。", B.Page)
    End Sub

    <Fact>
    Public Sub ReplyAndQuoteAppearInTheThread()
        Dim Author As Browser = Member()
        Dim Topic As String = NewTopic(Author, "Reply me", "the original words")
        Dim B As Browser = Member()
        Dim Path As String = "ValviNixReply.aspx?ForumID=2&TopicID=" & Topic
        B.GetPage(Path)
        ' The reply text holds < and &, so both the thread and the quote form must escape and
        ' restore it.
        B.Post(Path, "MyValviNixEditor", "a plain reply: 1 < 2 & 3", "Expression", "1.gif", "Submit_Post", "发 表")
        ' Index 1 is the second Quote link in page order, the one under the reply; the first
        ' belongs to the topic's own post.
        Dim ReplyID As String = Regex.Matches(B.GetPage("ValviNixShowPost.aspx?ForumID=2&TopicID=" & Topic), "ReplyID=(\d+)&Action=Quote")(1).Groups(1).Value
        Path = "ValviNixReply.aspx?ForumID=2&TopicID=" & Topic & "&ReplyID=" & ReplyID & "&Action=Quote"
        ' The textarea text is HTML-decoded so it can be compared with the raw characters that
        ' were posted.
        Dim Quoted As String = Web.HttpUtility.HtmlDecode(Regex.Match(B.GetPage(Path), "name=""MyValviNixEditor""[^>]*>([^<]*)</textarea>").Groups(1).Value)
        Assert.Contains("a plain reply: 1 < 2 & 3", Quoted)
        B.Post(Path, "MyValviNixEditor", Quoted & vbLf & "and my answer", "Expression", "1.gif", "Submit_Post", "发 表")
        Dim Page As String = B.GetPage("ValviNixShowPost.aspx?ForumID=2&TopicID=" & Topic)
        ' The expected order is the reply, the quote header, the quoted reply, and then the new
        ' answer.
        Assert.Matches("a plain reply[\s\S]*以下是引用[\s\S]*a plain reply[\s\S]*and my answer", Page)
        ' Three posts are the topic, the plain reply and the quoting reply.
        Assert.Contains("本主题帖数<b>3，</b>", Page)
        ' A TopicID that is not a number is reported as bad parameters.
        Assert.Contains("请指定正确的参数。", B.GetPage("ValviNixReply.aspx?ForumID=2&TopicID=x"))
    End Sub

    <Fact>
    Public Sub AuthorEditsThePostButAnotherMemberCannot()
        Dim B As Browser = Member()
        ' The content contains a literal </textarea> and an entity, so the edit form has to escape
        ' it to return it intact.
        Dim Topic As String = NewTopic(B, "Edit me", "old text </textarea> kept &lt;b&gt;")
        ' The edit link is scraped from the thread and &amp; is turned back into & to form a
        ' usable URL.
        Dim Path As String = Regex.Match(B.GetPage("ValviNixShowPost.aspx?ForumID=2&TopicID=" & Topic), "ValviNixEditPost\.aspx\?[^""]*").Value.Replace("&amp;", "&")
        Assert.Contains("old text", B.GetPage(Path))
        ' The loaded edit form is submitted with only the button, and the next assertion checks
        ' that this round trip stores the text exactly as written.
        B.Submit(Path, "Submit_Post", "发 表")
        Assert.Contains("<div>old text </textarea> kept &lt;b&gt;</p>", B.GetPage("ValviNixShowPost.aspx?ForumID=2&TopicID=" & Topic))
        B.GetPage(Path)
        B.Post(Path, "Title", "Edited title", "MyValviNixEditor", "new text", "Expression", "1.gif", "Submit_Post", "发 表")
        Dim Page As String = B.GetPage("ValviNixShowPost.aspx?ForumID=2&TopicID=" & Topic)
        Assert.Contains("new text", Page)
        ' A successful edit adds the "edited by the author" note.
        Assert.Contains("此贴子已经被作者于", Page)
        Assert.DoesNotContain("old text", Page)
        ' A second registered member gets a permission message from the same edit URL.
        Assert.Contains("你没有足够的权限编辑此帖子。", Member().GetPage(Path))
    End Sub

    <Fact>
    Public Sub AttachmentIsSavedAndItsTagGoesToTheEditorButAspxAndOversizeAreRefused()
        Dim B As Browser = Member()
        Dim Page As String = Upload(B, "notes.txt", Encoding.UTF8.GetBytes("attached words"))
        Assert.Contains("文件上传成功", Page)
        ' The success page appends the upload tag to the editor in the parent frame.
        Assert.Contains("parent.Form1.MyValviNixEditor.value+='[upload=txt]ValviNixViewFile.aspx?FileID=", Page)
        ' The saved file's ID is taken from the UpFileRename script line and must not be empty.
        Dim FileID As String = Regex.Match(Page, "UpFileRename\.value\+='(\d+),'").Groups(1).Value
        Assert.NotEqual("", FileID)
        Page = Upload(B, "picture.gif", Encoding.ASCII.GetBytes("GIF89a"))
        Dim Saved As String = Regex.Match(Page, "\[upload=gif\](UpLoadFile/[^\[]+)\[/upload\]").Groups(1).Value
        ' A plain WebClient, without the member's cookies, downloads the saved file from its path
        ' under UpLoadFile.
        Assert.Equal("GIF89a", New WebClient().DownloadString(Browser.BaseUrl & Saved))
        Assert.Contains("上传的文件格式不正确", Upload(B, "page.aspx", Encoding.ASCII.GetBytes("x")))
        ' New Byte(600 * 1024) {} has upper bound 614400, so 614401 bytes, just over 600 KB.
        Assert.Contains("上传的文件大小超过了限制", Upload(B, "big.zip", New Byte(600 * 1024) {}))
        ' The third upload is this visit's last, whatever count the browser's cookies claim.
        Assert.Contains("文件上传成功", Upload(B, "third.txt", Encoding.UTF8.GetBytes("x")))
        ' The cookie is reset to 0, and the page still refuses, so the limit is not taken from
        ' this cookie.
        B.Cookies.SetCookies(New Uri(Browser.BaseUrl), "OneUpNum=0; path=/")
        Assert.Contains("本次已经达到最大上传数！", B.GetPage("ValviNixPostUpLoad.aspx?ForumID=2"))
        Assert.Contains("你没有上传文件的权限！", New Browser().GetPage("ValviNixPostUpLoad.aspx?ForumID=2"))
    End Sub

    <Fact>
    Public Sub AttachedFileOpensFromTheThreadButAMissingOrUnknownFileIDGivesTheMessage()
        Dim B As Browser = Member()
        ' Only the [upload=txt]…[/upload] tag from the success page is kept and then used as the
        ' topic's content.
        Dim Tag As String = Regex.Match(Upload(B, "notes.txt", Encoding.UTF8.GetBytes("attached words")), "\[upload=txt\][^\[]+\[/upload\]").Value
        Dim Topic As String = NewTopic(B, "Attachment topic", Tag)
        Dim Link As String = Regex.Match(B.GetPage("ValviNixShowPost.aspx?ForumID=2&TopicID=" & Topic), "href=""(ValviNixViewFile\.aspx\?FileID=[^""]+)""").Groups(1).Value
        Assert.Equal("attached words", B.GetPage(Link))
        Assert.Contains("请指定正确的参数。", B.GetPage("ValviNixViewFile.aspx"))
        ' Both a missing FileID and an ID with no file give the bad-parameters message.
        Assert.Contains("请指定正确的参数。", B.GetPage("ValviNixViewFile.aspx?FileID=999999"))
    End Sub

    <Fact>
    Public Sub ModeratorLocksPinsMovesAwardsAndDeletesButAMemberIsRefused()
        Dim Author As Browser = Member()
        ' Random suffixes keep the titles unique, so the row patterns below match only these
        ' topics.
        Dim Topic As String = NewTopic(Author, "Moderate me " & Guid.NewGuid().ToString("N").Substring(0, 8), "words")
        Dim Other As String = NewTopic(Author, "Move me " & Guid.NewGuid().ToString("N").Substring(0, 8), "words")
        ' A member gets the refusal page, which Moderate returns as it is because it has no
        ' UserAction field.
        Assert.Contains("你没有锁定帖子的权限。", Moderate(Author, "LockTopic", Topic))
        Dim Admin As New Browser
        Admin.Login("admin", "admin123")
        ' The pattern runs from this topic's link to the end of its table row without crossing a
        ' </tr>, so the flags matched belong to this topic.
        Dim Row As String = "TopicID=" & Topic & """>Moderate me (?:(?!</tr>)[\s\S])*"
        Assert.Contains("操作成功", Moderate(Admin, "LockTopic", Topic))
        Assert.Matches(Row & "锁定:1", Admin.GetPage("ValviNixTopicList.aspx?ForumID=2"))
        Assert.Contains("该主题已经锁定", Author.GetPage("ValviNixReply.aspx?ForumID=2&TopicID=" & Topic))
        Moderate(Admin, "UnLockTopic", Topic)
        Assert.Matches(Row & "锁定:0", Admin.GetPage("ValviNixTopicList.aspx?ForumID=2"))
        Moderate(Admin, "TopTopic", Topic, "ForumID", "2")
        Assert.Matches(Row & "固顶:1", Admin.GetPage("ValviNixTopicList.aspx?ForumID=2"))
        ' UserAction 1 with money 7 and experience 4 produces 107 and 14 on the author's profile,
        ' so the author started at 100 and 10.
        Moderate(Admin, "AwardTopic", Topic, "UserAction", "1", "UserMoney", "7", "UserExperience", "4")
        Assert.Contains("金钱 107，经验 14", Admin.GetPage("ValviNixShowPost.aspx?ForumID=2&TopicID=" & Topic))
        ' Non-integer money is rejected with a message.
        Assert.Contains("金钱数必须为整数。", Moderate(Admin, "Punish", Topic, "UserAction", "2", "UserMoney", "x", "UserExperience", "1"))
        ' Moving the topic to board 3 must list it there and remove it from board 2.
        Moderate(Admin, "MoveTopic", Other, "ForumID", "3")
        Assert.Contains("TopicID=" & Other & """>Move me", Admin.GetPage("ValviNixTopicList.aspx?ForumID=3"))
        Assert.DoesNotContain("TopicID=" & Other & """>", Admin.GetPage("ValviNixTopicList.aspx?ForumID=2"))
        Moderate(Admin, "DelTopic", Topic)
        ' After deletion the thread reports the topic as locked or deleted.
        Assert.Contains("该帖子可能已经被锁定或者已经被管理员删除。", Admin.GetPage("ValviNixShowPost.aspx?ForumID=2&TopicID=" & Topic))
    End Sub

    <Fact>
    Public Sub ModeratorRepairCountsTheReplies()
        Dim B As Browser = Member()
        Dim Title As String = "Repair me " & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim Topic As String = NewTopic(B, Title, "words")
        Dim Path As String = "ValviNixReply.aspx?ForumID=2&TopicID=" & Topic
        Dim Other As New Browser
        ' Register returns the new user's name, which the bulk delete needs.
        Dim Name As String = FrontDoorTests.Register(Other, "secret12")
        For Each Text As String In {"one reply", "two replies"}
            Other.GetPage(Path)
            Other.Post(Path, "MyValviNixEditor", Text, "Expression", "1.gif", "Submit_Post", "发 表")
        Next
        ' Deleting the replier's posts in bulk leaves the topic's reply count at 2.
        Dim Admin As Browser = AdminTests.Admin()
        ' The delete page is loaded, then its user-name form is posted for board 2.
        Admin.GetPage("ValviNix_AllDel.aspx")
        Admin.Post("ValviNix_AllDel.aspx", "UserName", Name, "ForumID2", "2", "Submit_UserName", "删除")
        ' The pattern ends at the next <td> after the title, where the topic's reply count comes
        ' first in the form "n/".
        Dim Row As String = "TopicID=" & Topic & """>" & Title & "(?:(?!</tr>)[\s\S])*<td>"
        Assert.Matches(Row & "2/", Admin.GetPage("ValviNixTopicList.aspx?ForumID=2"))
        Assert.Contains("操作成功", Moderate(Admin, "Repair", Topic))
        ' Repair recounts the replies, and the count becomes 0 after the bulk delete.
        Assert.Matches(Row & "0/", Admin.GetPage("ValviNixTopicList.aspx?ForumID=2"))
    End Sub
End Class
