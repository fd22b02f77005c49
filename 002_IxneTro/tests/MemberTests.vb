Imports System.Linq
Imports System.Text.RegularExpressions

''' <summary>
''' Members and messages: profiles, profile edit, short messages and their boxes, friends, who is
''' online, the member lists, search and the pages with little code, driven as a browser would.
''' The seed makes alice and bob friends who take messages from friends only.
''' </summary>
Public Class MemberTests
    ''' <summary>
    ''' The login is asserted here, so a failed login stops the test at once instead of at a later
    ''' refusal.
    ''' </summary>
    Private Shared Function LoggedIn(ByVal UserName As String, ByVal Password As String) As Browser
        Dim B As New Browser
        Assert.Contains("登陆成功", B.Login(UserName, Password))
        Return B
    End Function

    ''' <summary>
    ''' Incept takes a comma-separated list of recipients. The button's name picks the action:
    ''' Submit_Send sends and Submit_Save keeps the message in the outbox. Its value is not checked.
    ''' </summary>
    Private Shared Function SendSms(ByVal B As Browser, ByVal Incept As String, ByVal Title As String, ByVal Content As String, Optional ByVal Button As String = "Submit_Send") As String
        B.GetPage("ValviNixSms.aspx")
        Return B.Post("ValviNixSms.aspx", "Incept", Incept, "Title", Title, "Content", Content, Button, "x")
    End Function

    <Fact>
    Public Sub ProfileShowsTheMemberAndRefusesAnUnknownName()
        Dim B As New Browser
        Dim Page As String = B.GetPage("ValviNixShowUser.aspx?UserName=bob")
        Assert.Contains("查看bob的个人资料", Page)
        Assert.Contains("mailto:bob@example.com", Page)
        Assert.Contains("论坛新手", Page)
        ' The pattern accepts "." or "," as the decimal mark and an optional space before "%".
        ' This allows for culture-dependent formatting of 0.00%.
        Assert.Matches("被删帖</td><td>0（0[.,]00\s?%）", Page)
        ' An unknown name and a missing name get different messages.
        Assert.Contains("论坛上没有你要找的用户。", B.GetPage("ValviNixShowUser.aspx?UserName=nobody-here"))
        Assert.Contains("请选择你要查询的用户", B.GetPage("ValviNixShowUser.aspx"))
    End Sub

    <Fact>
    Public Sub MemberEditsHisProfileWithTheOldPassword()
        Dim B As New Browser
        Dim Name As String = FrontDoorTests.Register(B, "secret12")
        B.GetPage("ValviNixUserModify.aspx")
        ' A wrong old password refuses the whole save.
        Assert.Contains("你提供的旧密码和现在的密码不相符", B.Submit("ValviNixUserModify.aspx", "UserOldPassword", "wrong-one", "UserEmail", "x@example.com", "Submit_Update", "修改资料"))
        B.GetPage("ValviNixUserModify.aspx")
        ' With no old password at all, the save is refused with a different message.
        Assert.Contains("你必须提供旧密码才可以进行资料修改。", B.Submit("ValviNixUserModify.aspx", "UserEmail", "x@example.com", "Submit_Update", "修改资料"))
        B.GetPage("ValviNixUserModify.aspx")
        ' FaceWidth is sent empty. The changed email, home page and first info field are checked
        ' next on the public profile.
        Assert.Contains("修改用户资料成功。", B.Submit("ValviNixUserModify.aspx", "UserOldPassword", "secret12", "UserEmail", Name & "@changed.example", "UserSign", "my new sign", "UserInfo0", "Real Name", "HomePage", "www.example.com", "FaceWidth", "", "Submit_Update", "修改资料"))
        Dim Profile As String = New Browser().GetPage("ValviNixShowUser.aspx?UserName=" & Name)
        Assert.Contains("mailto:" & Name & "@changed.example", Profile)
        Assert.Contains("<a href=""http://www.example.com"" Target=""_blank"">www.example.com</a>", Profile)
        Assert.Contains("Real Name", Profile)
        ' The form shows the saved values again, the answer kept as it was (not hashed anew).
        Dim Form As String = B.GetPage("ValviNixUserModify.aspx")
        Assert.Contains("my new sign", Form)
        ' The pattern needs name before value in the tag, and the name only has to end in
        ' UserHAnswer.
        Dim Answer As String = Regex.Match(Form, "name=""[^""]*UserHAnswer""[^>]*value=""([^""]*)""").Groups(1).Value
        ' Only the old password and the button are changed. Every other field goes back as the
        ' form showed it.
        B.Submit("ValviNixUserModify.aspx", "UserOldPassword", "secret12", "Submit_Update", "修改资料")
        Assert.Contains("value=""" & Answer & """", B.GetPage("ValviNixUserModify.aspx"))
        ' A guest gets the login-required notice.
        Assert.Contains("此页面要求登陆后才能操作。", New Browser().GetPage("ValviNixUserModify.aspx"))
    End Sub

    <Fact>
    Public Sub ProfileSaveAfterAPasswordChangeKeepsTheNewPassword()
        Dim B As New Browser
        Dim Name As String = FrontDoorTests.Register(B, "secret12")
        B.GetPage("ValviNixUserModify.aspx")
        ' UserPassword sets a new password, while the old one is still given in UserOldPassword.
        Assert.Contains("修改用户资料成功。", B.Submit("ValviNixUserModify.aspx", "UserOldPassword", "secret12", "UserPassword", "newpass34", "Submit_Update", "修改资料"))
        B.GetPage("ValviNixUserModify.aspx")
        Assert.Contains("修改用户资料成功。", B.Submit("ValviNixUserModify.aspx", "UserOldPassword", "newpass34", "Submit_Update", "修改资料"))
        Assert.Contains("登陆成功", New Browser().Login(Name, "newpass34"))
    End Sub

    <Fact>
    Public Sub FriendsExchangeMessagesAndStrangersAreRefused()
        Dim Alice As Browser = LoggedIn("alice", "alice123")
        Dim Title As String = "hi " & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' alice can reach bob even though he takes messages from friends only.
        Assert.Contains("短消息发送成功。", SendSms(Alice, "bob", Title, "hello bob"))
        Dim Bob As Browser = LoggedIn("bob", "bob12345")
        ' The message shows in bob's inbox and in alice's sent box.
        Assert.Contains(Title, Bob.GetPage("ValviNixSmsList.aspx?Action=InBox"))
        Assert.Contains(Title, Alice.GetPage("ValviNixSmsList.aspx?Action=IsSend"))
        ' Refusals: an unknown member, an empty message, a stranger writing to a friends-only member.
        Assert.Contains("论坛上没有nobody-here这个用户。", SendSms(Alice, "bob,nobody-here", "x", "y"))
        Assert.Contains("短消息内容不能为空。", SendSms(Alice, "bob", "x", ""))
        Assert.Contains("请输入你要发送的对象。", SendSms(Alice, "", "x", "y"))
        ' admin is not alice's friend, so alice's friends-only setting refuses him.
        Assert.Contains("用户alice设定了只有好友才能给他发送短消息", SendSms(LoggedIn("admin", "admin123"), "alice", "x", "y"))
        ' A guest is refused the compose page.
        Assert.Contains("你无权查看此页", New Browser().GetPage("ValviNixSms.aspx"))
    End Sub

    <Fact>
    Public Sub MessageBoxesSaveDeleteAndEmptyTheRecycleBin()
        Dim Alice As Browser = LoggedIn("alice", "alice123")
        Dim Draft As String = "draft " & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' A saved draft with two recipients goes to the outbox and is not sent.
        Assert.Contains("短消息保存成功。", SendSms(Alice, "bob,admin", Draft, "to send later", "Submit_Save"))
        Assert.Contains(Draft, Alice.GetPage("ValviNixSmsList.aspx?Action=OutBox"))
        Dim Title As String = "bin " & Guid.NewGuid().ToString("N").Substring(0, 8)
        SendSms(Alice, "bob", Title, "read me then bin me")
        Dim Bob As Browser = LoggedIn("bob", "bob12345")
        Dim InBox As String = Bob.GetPage("ValviNixSmsList.aspx?Action=InBox")
        Assert.Contains("read me then bin me", InBox)
        ' The tempered ((?!name="ID").)* stops the match at another row's checkbox, so the ID
        ' found belongs to the row holding Title. Singleline lets the match run across lines.
        Dim Id As String = Regex.Match(InBox, "value=""(\d+)""></td>((?!name=""ID"").)*" & Title, RegexOptions.Singleline).Groups(1).Value
        ' Delete with no ID chosen gets the parameter-error message.
        Assert.Contains("请选择相关参数或参数有错误！", Bob.Post("ValviNixSmsList.aspx?Action=InBox", "Submit_Del", "删除收件箱"))
        ' The inbox is reloaded before the real delete, so Post carries a current page's hidden
        ' fields.
        Bob.GetPage("ValviNixSmsList.aspx?Action=InBox")
        ' Deleting from the inbox moves the message to the recycle bin.
        Assert.Contains("删除的消息将置于您的回收站内", Bob.Post("ValviNixSmsList.aspx?Action=InBox", "ID", Id, "Submit_Del", "删除收件箱"))
        Assert.DoesNotContain(Title, Bob.GetPage("ValviNixSmsList.aspx?Action=InBox"))
        Assert.Contains(Title, Bob.GetPage("ValviNixSmsList.aspx?Action=Recycle"))
        ' Emptying the recycle bin deletes for good, as the warning in the reply says.
        Assert.Contains("删除的消息将不可恢复", Bob.Post("ValviNixSmsList.aspx?Action=Recycle", "Submit_DelAll", "清空垃圾箱"))
        Dim Recycle As String = Bob.GetPage("ValviNixSmsList.aspx?Action=Recycle")
        Assert.DoesNotContain(Title, Recycle)
        ' An emptied bin still shows a one-page pager, with no links to other pages.
        Assert.Contains("页次：<b>1</b>/<b>1</b>页", Recycle)
        Assert.DoesNotContain("&Page=", Recycle)
    End Sub

    <Fact>
    Public Sub GuestGetsOnlyTheNoticeForMessageBoxes()
        Dim Page As String = New Browser().GetPage("ValviNixSmsList.aspx?Action=InBox")
        Assert.Contains("你无权查看此页", Page)
        ' A guest gets neither the delete button nor the pager.
        Assert.DoesNotContain("Submit_Del", Page)
        Assert.DoesNotContain("页次：", Page)
    End Sub

    <Fact>
    Public Sub FriendsStrangersBlacklistAndTheFriendPicker()
        Dim Alice As Browser = LoggedIn("alice", "alice123")
        Dim Page As String = Alice.GetPage("ValviNixFriendList.aspx?FGroupID=1")
        Assert.Contains(">bob</a>", Page)
        ' Group 1 of alice's list holds bob, and the count shows one friend.
        Assert.Contains("好友数<b>1</b>", Page)
        Assert.Contains(">admin</a>", Alice.GetPage("ValviNixFriendList.aspx?FGroupID=2"))
        ' admin is in alice's group 2 but not her group 3, while bob's group 3 holds him.
        Assert.DoesNotContain(">admin</a>", Alice.GetPage("ValviNixFriendList.aspx?FGroupID=3"))
        Assert.Contains(">admin</a>", LoggedIn("bob", "bob12345").GetPage("ValviNixFriendList.aspx?FGroupID=3"))
        Page = Alice.GetPage("ValviNixSms.aspx")
        ' The Incept box's generated id is read so that the check can find the picker that passes
        ' it to DoTitle.
        Dim Incept As String = Regex.Match(Page, "name=""[^""]*Incept"" id=""([^""]*)""").Groups(1).Value
        Assert.Contains("<select onchange=""DoTitle('" & Incept & "',", Page)
        Assert.Contains("<option value=""bob"">bob</option>", Page)
        Assert.Contains("你无权查看此页", New Browser().GetPage("ValviNixFriendList.aspx"))
    End Sub

    <Fact>
    Public Sub WhoIsOnlineListsTheMembersAndGuestsSeen()
        Dim Name As String = FrontDoorTests.Register(New Browser, "secret12")
        ' The new member logs in on a second browser and opens a page there, so the feed has both
        ' a member and a guest to show.
        Dim Member As Browser = LoggedIn(Name, "secret12")
        Member.GetPage("ValviNixTopList.aspx?Orders=2")
        Dim Guest As New Browser
        Assert.Contains("name=""OnlineHiddenFrame""", Guest.GetPage("IxneTro.aspx"))
        Dim Feed As String = Guest.GetPage("ValviNixOnline.aspx?action=1&ForumID=0")
        Assert.Contains("function showonlist(", Feed)
        ' Each entry in OnlineStr ends in ^&%&. A newly registered member carries the
        ' newest-registration text.
        Assert.Matches("var OnlineStr='.*" & Name & "\^&%&最新用户注册\^&%&", Feed)
        Assert.Matches("var OnlineStr='.*客人\^&%&", Feed)
        ' Count must equal the number of @#^|@ separators inside OnlineStr, so the stated count
        ' matches the entries listed.
        Assert.Contains("nowbodarid=0;myid='0';Count=" & Regex.Matches(Regex.Match(Feed, "var OnlineStr='[^']*").Value, "@#\^\|@").Count & ";", Feed)
    End Sub

    <Fact>
    Public Sub MemberListsByPostsNewestMoneyAllAndStaff()
        Dim B As New Browser
        Dim Name As String = FrontDoorTests.Register(B, "secret12")
        ' Three members whose posts and money put them in another order in each of the two lists.
        Dim Admin As Browser = AdminTests.Admin(), N As New List(Of String)
        For Each Figures As String() In {({"99997", "99998"}), ({"99999", "99996"}), ({"99998", "99999"})}
            N.Add(FrontDoorTests.Register(New Browser, "secret12"))
            Admin.GetPage("ValviNix_User.aspx?ActionType=UserModify&UserName=" & N.Last)
            ' The admin user form sets the figures directly, so no posting is needed to reach
            ' them.
            Admin.Submit("ValviNix_User.aspx?ActionType=UserModify&UserName=" & N.Last, "UserTopicNum", Figures(0), "UserMoney", Figures(1), "Submit_Update", "修改资料")
        Next
        Assert.Matches(">" & N(1) & "</a>[\s\S]*>" & N(2) & "</a>[\s\S]*>" & N(0) & "</a>", B.GetPage("ValviNixTopList.aspx?Orders=1"))
        Assert.Contains(">" & Name & "</a>", B.GetPage("ValviNixTopList.aspx?Orders=2"))
        Assert.Matches(">" & N(2) & "</a>[\s\S]*>" & N(0) & "</a>[\s\S]*>" & N(1) & "</a>", B.GetPage("ValviNixTopList.aspx?Orders=3"))
        Assert.Contains(">" & Name & "</a>", B.GetPage("ValviNixTopList.aspx?Orders=4"))
        Dim Staff As String = B.GetPage("ValviNixTopList.aspx?Orders=5")
        ' The staff list holds admin but not the plain member alice.
        Assert.Contains(">admin</a>", Staff)
        Assert.DoesNotContain(">alice</a>", Staff)
    End Sub

    Private Shared Function Search(ByVal B As Browser, ByVal ParamArray Fields() As String) As String
        B.GetPage("ValviNixSearch.aspx")
        ' The post table and ForumID 0 are added after the caller's fields. Post maps each ID to
        ' its posted name through FieldName.
        Return B.Post("ValviNixSearch.aspx", Fields.Concat({"ValviNixLists", "ValviNixPost1", "ForumID", "0"}).ToArray())
    End Function

    <Fact>
    Public Sub SearchFindsTopicsByTitleContentAndAuthor()
        Dim B As Browser = LoggedIn("alice", "alice123")
        Dim Word As String = "t" & Guid.NewGuid().ToString("N").Substring(0, 9), Body As String = "c" & Guid.NewGuid().ToString("N").Substring(0, 9)
        B.GetPage("ValviNixNewPost.aspx?ForumID=2")
        ' The title word and the body word are separate unique strings, so each search can only
        ' match through its own field.
        B.Submit("ValviNixNewPost.aspx?ForumID=2", "Title", "Topic " & Word, "MyValviNixEditor", "text " & Body, "Submit_Post", "x")
        Dim Link As String = "<a href=""ValviNixShowPost.aspx\?ForumID=2&TopicID=\d+"">Topic " & Word & "</a>"
        Assert.Matches(Link, Search(B, "keyword", Word, "sType", "2", "pSearch", "1"))
        Assert.Matches(Link, Search(B, "keyword", Body, "sType", "2", "pSearch", "2"))
        Assert.DoesNotContain(Word, Search(B, "keyword", Body, "sType", "2", "pSearch", "1"))
        ' sType 1 with nSearch 1 finds the topic by its author.
        Assert.Matches(Link, Search(B, "keyword", "alice", "sType", "1", "nSearch", "1"))
        Assert.Matches(Link, B.GetPage("ValviNixSearch.aspx?sType=3"))
        ' The same searches also work as plain GETs with the query in the URL.
        Assert.Matches(Link, B.GetPage("ValviNixSearch.aspx?sType=1&nSearch=3&KeyWord=alice"))
        ' Refusals: a keyword outside 4 to 20 characters, no post table chosen, a guest.
        Assert.Contains("关键字的长度必须大于<b>4</b>，小于<b>20</b>。", Search(B, "keyword", "abc", "sType", "2", "pSearch", "1"))
        B.GetPage("ValviNixSearch.aspx")
        ' An empty ValviNixLists is refused with the message to choose a table.
        Assert.Contains("请选择所要查询的数据表。", B.Post("ValviNixSearch.aspx", "keyword", Word, "sType", "2", "pSearch", "1", "ValviNixLists", ""))
        Assert.Contains("你无权查看此页", New Browser().GetPage("ValviNixSearch.aspx"))
    End Sub

    <Fact>
    Public Sub SearchResultsPageByLinksWithoutAGoBox()
        Dim B As Browser = LoggedIn("alice", "alice123")
        Dim Word As String = "p" & Guid.NewGuid().ToString("N").Substring(0, 9), Page As String
        ' Topics are added until the result no longer says "/<b>1</b>页", which means there is more
        ' than one page.
        Do
            PostTests.NewTopic(B, "Paged " & Word, "text")
            Page = Search(B, "keyword", Word, "sType", "2", "pSearch", "1")
        Loop While Page.Contains("/<b>1</b>页")
        ' The board lists the topics of one second oldest first: after a second, the topics that later tests make come
        ' before these twenty-odd on the board's first page.
        Threading.Thread.Sleep(1000)
        ' The pager has no Page input box, only links.
        Assert.DoesNotContain("name=Page", Page)
        ' The Page=2 link (single-quoted href) is followed, and the first Paged topic link on that
        ' page is taken. It must exist and must not be on page 1.
        Dim Second As String = Regex.Match(B.GetPage(Regex.Match(Page, "href='(ValviNixSearch\.aspx\?[^']*&Page=2)'").Groups(1).Value), "TopicID=\d+"">Paged").Value
        Assert.NotEqual("", Second)
        Assert.DoesNotContain(Second, Page)
    End Sub

    <Fact>
    Public Sub PagesWithLittleCodeOpen()
        Dim B As New Browser
        For Each Path As String In {"ValviNixHelp.aspx", "ValviNixEvent.aspx", "ValviNixBaseModify.aspx"}
            Dim Page As String = B.GetPage(Path)
            ' Each of these pages shows the site title, the navigation list and the footer.
            Assert.Matches("<title[^>]*>IxneTro", Page)
            Assert.Contains("IxneTroNavClassList", Page)
            Assert.Contains("Powered by", Page)
        Next
        Assert.Contains("ValviNixSearch.aspx", B.GetPage("ValviNixHelp.aspx"))
        Assert.Contains("论坛权限说明", B.GetPage("ValviNixPermission.aspx"))
    End Sub
End Class
