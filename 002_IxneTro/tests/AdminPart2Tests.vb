Imports System.Text.RegularExpressions
Imports System.Web

''' <summary>
''' The admin area, part 2, as the seeded admin runs it: boards and their settings, members,
''' groups, grades, member classes, post tables, recounts, and the admin controls' host pages.
''' </summary>
Public Class AdminPart2Tests
    ''' <summary>
    ''' Appends the first 8 hex digits of a new GUID to the prefix, for example F followed by 8 hex
    ''' digits. The names stay unique even on shared pages such as the home page.
    ''' </summary>
    Private Shared Function NewName(ByVal Prefix As String) As String
        Return Prefix & Guid.NewGuid.ToString("N").Substring(0, 8)
    End Function

    ''' <summary>The ForumID of the named board in the admin board tree.</summary>
    Private Shared Function ForumID(ByVal B As Browser, ByVal Name As String) As String
        ' Group 3 is the ForumID from the board's Add link in the next cell. The optional groups
        ' skip a full-width count such as （3） and a closing </B> after the name. When nothing
        ' matches, the result is an empty string.
        Return Regex.Match(B.GetPage("ValviNix_Forum.aspx"), Regex.Escape(Name) & "(（\d+）)?(</B>)?</td><td[^>]*><a href=ValviNix_Forum.aspx\?ActionType=Add&ForumID=(\d+)>").Groups(3).Value
    End Function

    ''' <summary>Deletes the board with the key that the delete links of the admin board tree carry.</summary>
    Private Shared Function DelForum(ByVal B As Browser, ByVal ID As String) As String
        ' The Key is taken from the first delete link on the tree, whichever board it belongs to,
        ' and is sent with the given ID.
        Return B.GetPage("ValviNix_Forum.aspx?ActionType=Del&ForumID=" & ID & "&Key=" & Regex.Match(B.GetPage("ValviNix_Forum.aspx"), "ActionType=Del&ForumID=\d+&Key=(\w+)").Groups(1).Value)
    End Function

    ''' <summary>
    ''' Loads the add form and then posts a board named Name under ParentID, with skin 1 and no
    ''' picture. The first test uses ParentID 0 for its top-level classes.
    ''' </summary>
    Private Shared Function AddForum(ByVal B As Browser, ByVal Name As String, ByVal ParentID As String) As String
        B.GetPage("ValviNix_Forum.aspx?ActionType=Add")
        Return B.Post("ValviNix_Forum.aspx?ActionType=Add", "NewForumName", Name, "NewForumReadme", "介绍" & Name, "NewParentID", ParentID, "NewSkinID", "1", "NewForumPic", "", "Submit_AddForum", "添加")
    End Function

    ''' <summary>The order boxes (name, value) of the order page Path, with the values of A and B swapped.</summary>
    Private Shared Function SwapOrders(ByVal B As Browser, ByVal Path As String, ByVal Box As String, ByVal A As String, ByVal C As String) As String
        ' Each match yields the row's name, up to any full-width count (group 1), and the value of
        ' its order box (group 2). Names are trimmed of full-width spaces before being used as
        ' keys. Every box is then posted in page order with the values of A and C exchanged, so
        ' rows X 1, A 2, C 3 post 1, 3, 2.
        Dim Rows As MatchCollection = Regex.Matches(B.GetPage(Path), ">(?:<[^>]*>)*([^<>（]+)(?:（\d+）)?(?:</B>)?</td><td[^>]*><input type=text name=""" & Box & """ size=4 value=""(\d+)""")
        Dim Orders As New Dictionary(Of String, String)
        For Each Row As Match In Rows
            Orders(Row.Groups(1).Value.Trim("　"c)) = Row.Groups(2).Value
        Next
        Dim Fields As New List(Of String)
        For Each Row As Match In Rows
            Dim Name As String = Row.Groups(1).Value.Trim("　"c)
            ' A takes C's value, C takes A's value, and every other row keeps its own.
            Fields.Add(Box) : Fields.Add(Orders(If(Name = A, C, If(Name = C, A, Name))))
        Next
        Return B.Post(Path, Fields.ToArray)
    End Function

    ''' <summary>
    ''' Adds two classes and two boards under the first class, then checks the order on an anonymous
    ''' home page. It then swaps the orders at both levels, moves a board to the other class and
    ''' deletes boards, reading each change back from the home page.
    ''' </summary>
    <Fact>
    Public Sub BoardsAreAddedOrderedEditedAndDeletedAndTheFrontEndFollows()
        Dim B As Browser = AdminTests.Admin()
        Dim Name As String = NewName("F")
        Assert.Contains("成功", AddForum(B, Name & "C1", "0"))
        Assert.Contains("成功", AddForum(B, Name & "C2", "0"))
        Dim C1 As String = ForumID(B, Name & "C1"), C2 As String = ForumID(B, Name & "C2")
        Assert.Contains("成功", AddForum(B, Name & "B1", C1))
        Assert.Contains("成功", AddForum(B, Name & "B2", C1))
        ' An empty name is refused with the name-required message.
        Assert.Contains("论坛名称不能为空", AddForum(B, "", C1))
        Dim Home As String = New Browser().GetPage("IxneTro.aspx")
        ' Before any reorder, the home page lists C1, then its boards B1 and B2, then C2, in the
        ' order they were added.
        Assert.True(Home.IndexOf(Name & "C1") < Home.IndexOf(Name & "B1") And Home.IndexOf(Name & "B1") < Home.IndexOf(Name & "B2") And Home.IndexOf(Name & "B2") < Home.IndexOf(Name & "C2"))
        Assert.Contains("子版面分类排序成功", SwapOrders(B, "ValviNix_Forum.aspx?ActionType=ForumOrders&ForumID=" & C1, "ForumOrdersID", Name & "B1", Name & "B2"))
        Assert.Contains("一级分类排序", SwapOrders(B, "ValviNix_Forum.aspx?ActionType=ClassOrders", "ClassOrdersID", Name & "C1", Name & "C2"))
        B.GetPage("ValviNix_Forum.aspx?ActionType=ClassOrders")
        ' A single order box set to 300 is refused, because order values must be 0 to 255.
        Assert.Contains("排序值必须是0到255之间的整数", B.Post("ValviNix_Forum.aspx?ActionType=ClassOrders", "ClassOrdersID", "300"))
        Home = New Browser().GetPage("IxneTro.aspx")
        ' After both swaps, C2 comes before C1 and B2 comes before B1.
        Assert.True(Home.IndexOf(Name & "C2") < Home.IndexOf(Name & "C1") And Home.IndexOf(Name & "B2") < Home.IndexOf(Name & "B1"))
        Dim B1 As String = ForumID(B, Name & "B1")
        B.GetPage("ValviNix_Forum.aspx?ActionType=Edit&ForumID=" & B1)
        ' B1 is renamed B3 and moved under C2, so the home page shows it after C2 and before C1.
        Assert.Contains("修改论坛版面<b>[" & Name & "B3]</b>成功", B.Submit("ValviNix_Forum.aspx?ActionType=Edit&ForumID=" & B1, "EditForumName", Name & "B3", "EditParentID", C2, "Button1", "保存"))
        Home = New Browser().GetPage("IxneTro.aspx")
        Assert.True(Home.IndexOf(Name & "C2") < Home.IndexOf(Name & "B3") And Home.IndexOf(Name & "B3") < Home.IndexOf(Name & "C1"))
        ' The class the board left counts one board less, so once that board is gone it may go.
        Assert.Contains("失败", DelForum(B, C1))
        ' A delete link that did not come from this session's board tree is refused.
        Assert.Contains("请指定正确的参数。", B.GetPage("ValviNix_Forum.aspx?ActionType=Del&ForumID=" & ForumID(B, Name & "B2")))
        Assert.Contains("成功", DelForum(B, ForumID(B, Name & "B2")))
        Assert.Contains("成功", DelForum(B, C1))
        Home = New Browser().GetPage("IxneTro.aspx")
        Assert.DoesNotContain(Name & "C1", Home)
        Assert.Contains(Name & "B3", Home)
    End Sub

    ''' <summary>
    ''' Saves board settings with two topic categories and checks that the board shows as locked and
    ''' is closed outside its hours. It then adds, edits, passes and deletes moderators.
    ''' </summary>
    <Fact>
    Public Sub BoardSettingsAndModeratorsAreSavedAndShown()
        Dim B As Browser = AdminTests.Admin()
        Dim Name As String = NewName("S")
        AddForum(B, Name, "1")
        Dim ID As String = ForumID(B, Name)
        ' Opening hours that leave out this hour and the next.
        Dim H As Integer = (Now.Hour + 2) Mod 23
        Dim Hours As String = H & "," & (H + 1) & "," & H & "," & (H + 1)
        ' The settings form is submitted once per category, each time with that category in the
        ' new-topic box.
        For Each Topic As String In {"公告", "讨论"}
            B.GetPage("ValviNix_ForumSetting.aspx?ForumID=" & ID)
            Assert.Contains("进行高级设置成功", B.Submit("ValviNix_ForumSetting.aspx?ForumID=" & ID, "Forum_Setting6", "1", "Forum_Setting7", "1", "Forum_Setting8", Hours, "ForumTopic", Topic, "TopicPic", Topic & ".gif", "TopicModeID", "1"))
        Next
        B.GetPage("ValviNix_ForumSetting.aspx?ForumID=" & ID)
        Assert.Contains("name=""ForumTopic"" value=""公告""", B.Page)
        Assert.Contains("name=""ForumTopic"" value=""讨论""", B.Page)
        ' The blank row for a new topic comes first in the form, so 讨论 was stored before 公告; the rows show in stored order.
        Assert.Matches("value=""讨论""[\s\S]*value=""公告""", B.Page)
        ' With these settings, the home page marks the board as locked and its topic list refuses
        ' a visitor outside the opening hours.
        Assert.Matches(Name & "</a>\s*（本版面已锁定）", New Browser().GetPage("IxneTro.aspx"))
        Assert.Contains("现在不是论坛的开放时间。", New Browser().GetPage("ValviNixTopicList.aspx?ForumID=" & ID))
        Dim M1 As String = FrontDoorTests.Register(New Browser, "secret12"), M2 As String = FrontDoorTests.Register(New Browser, "secret12")
        Dim Add As String = "ValviNix_ForumSetting.aspx?ActionType=AddMaster&ForumID=" & ID
        ' M1 is added as not passed and M2 as passed.
        For Each Row As String() In {({M1, "0"}), ({M2, "1"})}
            B.GetPage(Add)
            Assert.Contains("添加版主<b>[" & Row(0) & "]</b>资料成功", B.Post(Add, "UserName", Row(0), "IsMainMaster", "0", "IsPassed", Row(1), "ReadMe", "介绍" & Row(0), "Submit", "添加"))
        Next
        B.GetPage(Add)
        Assert.Contains("请输入版主介绍", B.Post(Add, "UserName", M1, "IsMainMaster", "0", "IsPassed", "0", "ReadMe", "", "Submit", "添加"))
        Dim List As String = B.GetPage("ValviNix_ForumSetting.aspx?ActionType=ForumMaster&ForumID=" & ID)
        ' The moderator record IDs are read from the list rows for use in the edit, pass and
        ' delete links.
        Dim Master1 As String = Regex.Match(List, "<td>(\d+)</td><td>" & M1 & "</td>").Groups(1).Value
        Dim Master2 As String = Regex.Match(List, "<td>(\d+)</td><td>" & M2 & "</td>").Groups(1).Value
        B.GetPage("ValviNix_ForumSetting.aspx?ActionType=ModifyMaster&ForumID=" & ID & "&ID=" & Master1)
        Assert.Contains("成功", B.Submit("ValviNix_ForumSetting.aspx?ActionType=ModifyMaster&ForumID=" & ID & "&ID=" & Master1, "ReadMe", "主版主", "IsMainMaster", "1", "Submit", "更新"))
        Assert.Contains("成功", B.GetPage("ValviNix_ForumSetting.aspx?ActionType=PassMaster&ForumID=" & ID & "&ID=" & Master1))
        Assert.Contains("成功", B.GetPage("ValviNix_ForumSetting.aspx?ActionType=DelForumMaster&ForumID=" & ID & "&ID=" & Master2))
        Assert.Contains("请指定正确的参数", B.GetPage("ValviNix_ForumSetting.aspx?ActionType=DelForumMaster&ForumID=" & ID & "&ID=x"))
        ' After M1 is made main moderator and passed, both flag cells read True and the
        ' introduction holds the edited text. M2's row is gone.
        Assert.Matches("<td>" & M1 & "</td><td>True</td><td>True</td><td>[^<]*</td><td>主版主</td>", B.GetPage("ValviNix_ForumSetting.aspx?ActionType=ForumMaster&ForumID=" & ID))
        Assert.DoesNotContain(M2, B.Page)
        Dim Home As String = New Browser().GetPage("IxneTro.aspx")
        ' The home page links M1 after the board name, on the same line or the next, and gives M2
        ' no link.
        Assert.Matches(Name & "</a>[^\n]*\n?[^\n]*>" & M1 & "</a>", Home)
        Assert.DoesNotContain("UserName=" & M2 & ">", Home)
    End Sub

    ''' <summary>
    ''' Lists, pages, searches, edits, locks, repairs and deletes members. A second member is used
    ''' for grade promotion and for a group action.
    ''' </summary>
    <Fact>
    Public Sub MembersAreListedSearchedModifiedFixedAndDeleted()
        Dim B As Browser = AdminTests.Admin()
        Dim Name As String = NewName("u")
        FrontDoorTests.Register(New Browser, "secret12", Name & "a")
        FrontDoorTests.Register(New Browser, "secret12", Name & "b")
        Dim List As String = B.GetPage("ValviNix_User.aspx?ActionType=UserSearch&SearchType=1")
        ' Members are registered until the full list counts more than 20, so that a second page
        ' exists.
        Do While CInt(Regex.Match(List, "用户数<b>(\d+)").Groups(1).Value) <= 20
            FrontDoorTests.Register(New Browser, "secret12")
            List = B.GetPage("ValviNix_User.aspx?ActionType=UserSearch&SearchType=1")
        Loop
        Dim IDa As String = Regex.Match(List, "<td>(\d+)</td><td>" & Name & "a</td>").Groups(1).Value
        Dim IDb As String = Regex.Match(List, "<td>(\d+)</td><td>" & Name & "b</td>").Groups(1).Value
        Assert.Contains("<a href='ValviNix_User.aspx?ActionType=UserSearch&SearchType=1&Page=2'>[2]</a>", List)
        Dim Page2 As MatchCollection = Regex.Matches(B.GetPage("ValviNix_User.aspx?ActionType=UserSearch&SearchType=1&Page=2"), "name=""UserID"" value=""(\d+)""")
        ' The first ID on page 2 is below the twentieth ID on page 1, so the list runs by
        ' descending ID, twenty to a page.
        Assert.True(Page2.Count > 0 AndAlso CInt(Page2(0).Groups(1).Value) < CInt(Regex.Matches(List, "name=""UserID"" value=""(\d+)""")(19).Groups(1).Value))
        B.GetPage("ValviNix_User.aspx")
        ' A search by the shared prefix finds both new members and none of the seeded ones.
        Dim Found As String = B.Submit("ValviNix_User.aspx", "UserName", Name, "Submit_Search", "搜索")
        Assert.Contains("<td>" & Name & "a</td>", Found)
        Assert.Contains("<td>" & Name & "b</td>", Found)
        Assert.DoesNotContain("<td>alice</td>", Found)
        Dim Modify As String = "ValviNix_User.aspx?ActionType=UserModify&UserName=" & Name & "a"
        B.GetPage(Modify)
        ' Locks member a and sets 50 topics and a signature. Search type 9 then lists a, and a
        ' login as a is refused.
        Assert.Contains("修改用户" & Name & "a资料成功", B.Submit(Modify, "UserIsLocked", "1", "UserTopicNum", "50", "UserSign", "签名" & Name, "Submit_Update", "修改资料"))
        Assert.Contains("<td>" & Name & "a</td>", B.GetPage("ValviNix_User.aspx?ActionType=UserSearch&SearchType=9"))
        Assert.Contains("已被管理员锁定", New Browser().Login(Name & "a", "secret12"))
        Assert.Contains("value=""50"" size=""5"" name=""MyValviNixUserModify$ctl00$UserTopicNum""", B.GetPage(Modify))
        Assert.Contains("签名" & Name, B.Page)
        ' The repair resets a's topic count from 50 to 0, since a has no posts.
        Assert.Contains("修复用户<b>" & Name & "a</b>的数据成功", B.GetPage("ValviNix_User.aspx?ActionType=FixUserData&UserName=" & Name & "a"))
        Assert.Contains("value=""0"" size=""5"" name=""MyValviNixUserModify$ctl00$UserTopicNum""", B.GetPage(Modify))
        Assert.Contains("找不到该用户", B.GetPage("ValviNix_User.aspx?ActionType=FixUserData&UserName=" & Name & "z"))
        ' A member with enough posts is given the grade for them when he logs in.
        Dim ModifyB As String = "ValviNix_User.aspx?ActionType=UserModify&UserName=" & Name & "b"
        B.GetPage(ModifyB)
        ' Member b is given 50 topics, so logging in as b raises b's grade to 初级会员.
        B.Submit(ModifyB, "UserTopicNum", "50", "Submit_Update", "修改资料")
        Call New Browser().Login(Name & "b", "secret12")
        Assert.Contains("Selected>初级会员</Option>", B.GetPage(ModifyB))
        Assert.Contains(Name & "a 的版面权限", B.GetPage("ValviNix_User.aspx?ActionType=UserPermission&UserName=" & Name & "a&UserID=" & IDa))
        Assert.Contains("默认版面", B.Page)
        B.GetPage("ValviNix_User.aspx?ActionType=UserSearch&SearchType=1")
        ' Running action 1 with no user ticked is refused.
        Assert.Contains("请选择你要操作的对象（用户）", B.Post("ValviNix_User.aspx?ActionType=UserSearch&SearchType=1", "UserAction", "1", "ValviNixUserGroup", "4", "Submit_Action", "执行"))
        B.GetPage("ValviNix_User.aspx?ActionType=UserSearch&SearchType=1")
        ' After action 1 on b with group 4, the full list no longer shows b, while a stays.
        Assert.Contains("操作成功", B.Post("ValviNix_User.aspx?ActionType=UserSearch&SearchType=1", "UserID", IDb, "UserAction", "1", "ValviNixUserGroup", "4", "Submit_Action", "执行"))
        Found = B.GetPage("ValviNix_User.aspx?ActionType=UserSearch&SearchType=1")
        Assert.DoesNotContain("<td>" & Name & "b</td>", Found)
        Assert.Contains("<td>" & Name & "a</td>", Found)
    End Sub

    ''' <summary>
    ''' Adds two groups, refuses a blank name and edits one group. It then checks that deleting
    ''' group 4 is refused and deletes the edited group.
    ''' </summary>
    <Fact>
    Public Sub GroupsAreListedAddedEditedAndDeletedAboveSeven()
        Dim B As Browser = AdminTests.Admin()
        Dim Name As String = NewName("G")
        For Each Row As String In {"1", "2"}
            B.GetPage("ValviNix_UserGroup.aspx?ActionType=Add")
            Assert.Contains("添加论坛用户组成功", B.Submit("ValviNix_UserGroup.aspx?ActionType=Add", "UserGroupName", Name & Row, "Submit", "保存"))
        Next
        B.GetPage("ValviNix_UserGroup.aspx?ActionType=Add")
        Assert.Contains("用户组名称不能为空", B.Submit("ValviNix_UserGroup.aspx?ActionType=Add", "UserGroupName", " ", "Submit", "保存"))
        Dim List As String = B.GetPage("ValviNix_UserGroup.aspx")
        Assert.Matches("<td[^>]*>管理员</td><td[^>]*>\d+</td><td[^>]*><a href=""ValviNix_UserGroup.aspx\?ActionType=Edit&UserGroupID=1&[^""]*"">编辑</a></td>", List)
        ' Group 1 of this match is the new group's ID, read from its row, which shows 0 members
        ' and an Edit link.
        Dim ID As String = Regex.Match(List, Name & "1</td><td[^>]*>0</td><td[^>]*><a href=""ValviNix_UserGroup.aspx\?ActionType=Edit&UserGroupID=(\d+)").Groups(1).Value
        Assert.Contains(Name & "2</td><td", List)
        ' The Edit link carries extra query values written with &amp; in the HTML, so it is
        ' decoded before use.
        Dim Edit As String = HttpUtility.HtmlDecode(Regex.Match(List, "ValviNix_UserGroup.aspx\?ActionType=Edit&UserGroupID=" & ID & "&[^""]*").Value)
        B.GetPage(Edit)
        ' Setting 10 is set to 77 and the group is renamed Name9. The edit page then shows 77.
        Assert.Contains("更新用户组", B.Submit(Edit, "UserGroupSetting10", "77", "UserGroupName", Name & "9", "Submit", "保存"))
        Assert.Contains("value=""77"" size=""6"" name=""MyValviNixEditGroup$ctl00$UserGroupSetting10""", B.GetPage(Edit))
        Assert.Contains(Name & "9</td>", B.GetPage("ValviNix_UserGroup.aspx"))
        Assert.Contains("默认用户组不允许删除", B.GetPage("ValviNix_UserGroup.aspx?ActionType=Del&UserGroupID=4"))
        ' The new group is deleted by its ID, so Name1 is gone from the list while Name2 stays.
        Assert.Contains("删除<b>" & ID & "</b>用户组成功", B.GetPage("ValviNix_UserGroup.aspx?ActionType=Del&UserGroupID=" & ID))
        List = B.GetPage("ValviNix_UserGroup.aspx")
        Assert.DoesNotContain(Name & "1<", List)
        Assert.Contains(Name & "2<", List)
    End Sub

    ''' <summary>
    ''' Adds two grades, refuses a non-integer post count, renames one grade through the grade list
    ''' and saves permissions for it.
    ''' </summary>
    <Fact>
    Public Sub GradesAreEditedAddedAndGivenPermissions()
        Dim B As Browser = AdminTests.Admin()
        Dim Name As String = NewName("R")
        For Each Row As String In {"1", "2"}
            B.GetPage("ValviNix_UserGrade.aspx?ActionType=Add")
            ' LeastPost is 900 followed by the row number, giving 9001 and 9002.
            Assert.Contains("添加用户等级<b>" & Name & Row & "</b>成功", B.Submit("ValviNix_UserGrade.aspx?ActionType=Add", "UserGradeName", Name & Row, "LeastPost", "900" & Row, "UserGradePic", "level3.gif", "UserGroupID", "4", "Submit_Add", "添加"))
        Next
        B.GetPage("ValviNix_UserGrade.aspx?ActionType=Add")
        Assert.Contains("用户等级最少发帖数必须为整数", B.Submit("ValviNix_UserGrade.aspx?ActionType=Add", "UserGradeName", Name, "LeastPost", "many", "UserGradePic", "x.gif", "UserGroupID", "4", "Submit_Add", "添加"))
        B.GetPage("ValviNix_UserGrade.aspx")
        ' The held page is edited so that the following Submit posts the list form with Name1
        ' renamed to Name3.
        B.Page = B.Page.Replace("value=""" & Name & "1"" name=""UserGradeName""", "value=""" & Name & "3"" name=""UserGradeName""")
        Assert.Contains("更新用户等级成功", B.Submit("ValviNix_UserGrade.aspx"))
        Dim Grades As String = B.GetPage("ValviNix_UserGrade.aspx")
        Assert.Contains("value=""" & Name & "3"" name=""UserGradeName""", Grades)
        Assert.Contains("value=""" & Name & "2"" name=""UserGradeName""", Grades)
        Assert.Contains("value=""论坛新手"" name=""UserGradeName""", Grades)
        ' The grade ID sits in the hidden box just before the row's name box.
        Dim ID As String = Regex.Match(Grades, "value=""(\d+)"" name=""UserGradeID""><input size=20 value=""" & Name & "3""").Groups(1).Value
        B.GetPage("ValviNix_UserGrade.aspx?ActionType=Perss&UserGradeID=" & ID)
        ' Setting 11 is set to 66 and setting 1 to 0. The reloaded page shows 66, with the 0
        ' option checked.
        Assert.Contains("更新论坛用户等级<b>" & ID & "</b>成功", B.Submit("ValviNix_UserGrade.aspx?ActionType=Perss&UserGradeID=" & ID, "UserGroupSetting11", "66", "UserGroupSetting1", "0", "Submit", "保存"))
        B.GetPage("ValviNix_UserGrade.aspx?ActionType=Perss&UserGradeID=" & ID)
        Assert.Contains("value=""66"" size=""6""", B.Page)
        Assert.Contains("name=""MyValviNixPerss$ctl00$UserGroupSetting1"" value=""0"" checked=""checked""", B.Page)
    End Sub

    ''' <summary>
    ''' Gives a member a new grade and then deletes the grade. It checks that the member is then
    ''' neither shown as 版主 nor offered moderator actions on a topic.
    ''' </summary>
    <Fact>
    Public Sub AGradeIsDeletedFromItsLinkAndItsMembersAreNotMadeModerators()
        Dim B As Browser = AdminTests.Admin()
        Dim Name As String = NewName("D")
        Dim M As New Browser
        Dim Member As String = FrontDoorTests.Register(M, "secret12")
        Dim Topic As String = PostTests.NewTopic(M, "Mine " & Name, "words")
        B.GetPage("ValviNix_UserGrade.aspx?ActionType=Add")
        B.Submit("ValviNix_UserGrade.aspx?ActionType=Add", "UserGradeName", Name, "LeastPost", "0", "UserGradePic", "level3.gif", "UserGroupID", "4", "Submit_Add", "添加")
        ' Group 1 is the grade's ID. Group 2 is the number in the cell after the name, which is
        ' posted as the member's ValviNixUserGrade.
        Dim Row As Match = Regex.Match(B.GetPage("ValviNix_UserGrade.aspx"), "value=""(\d+)"" name=""UserGradeID""><input size=20 value=""" & Name & """[^<]*</td><td[^>]*><input size=10 value=""(\d+)""")
        Dim Del As String = Row.Groups(1).Value
        Assert.Contains("<a href=""ValviNix_UserGrade.aspx?ActionType=Del&UserGradeID=" & Del & """>删除</a>", B.Page)
        Dim Modify As String = "ValviNix_User.aspx?ActionType=UserModify&UserName=" & Member
        B.GetPage(Modify)
        B.Submit(Modify, "ValviNixUserGrade", Row.Groups(2).Value, "Submit_Update", "修改资料")
        Assert.Contains("Selected>" & Name & "</Option>", B.GetPage(Modify))
        ' The grade is deleted by following its link from the grade list. Afterwards the grade is
        ' gone from the list and the member's select does not show 版主.
        Assert.Contains("删除用户等级成功", B.GetPage("ValviNix_UserGrade.aspx?ActionType=Del&UserGradeID=" & Del))
        Assert.DoesNotContain(Name, B.GetPage("ValviNix_UserGrade.aspx"))
        Assert.DoesNotContain("Selected>版主</Option>", B.GetPage(Modify))
        M = New Browser
        M.Login(Member, "secret12")
        ' The member's delete-topic page carries no UserAction control, so the member has no
        ' moderator actions on board 2.
        Assert.DoesNotContain("UserAction", M.GetPage("ValviNixPostings.aspx?Action=DelTopic&ForumID=2&TopicID=" & Topic))
    End Sub

    ''' <summary>
    ''' Finds a new member through the search form and runs actions on the ID ticked in that result.
    ''' </summary>
    <Fact>
    Public Sub AnActionReachesTheMembersChosenFromTheAdvancedSearch()
        Dim B As Browser = AdminTests.Admin()
        Dim M As New Browser
        Dim Name As String = FrontDoorTests.Register(M, "secret12")
        PostTests.NewTopic(M, "Mine " & Name, "words")
        B.GetPage("ValviNix_User.aspx")
        Dim Found As String = B.Submit("ValviNix_User.aspx", "UserName", Name, "Submit_Search", "搜索")
        Dim ID As String = Regex.Match(Found, "<td>(\d+)</td><td>" & Name & "</td>").Groups(1).Value
        ' Deleting all his posts twice takes his one post off once.
        For Each Time As Integer In {1, 2}
            ' The held page is reset to the search result before each submit, so every action
            ' posts the same form.
            B.Page = Found
            Assert.Contains("操作成功", B.Submit("ValviNix_User.aspx", "UserID", ID, "UserAction", "3", "Submit_Action", "执行"))
        Next
        ' After two runs of action 3, the member's topic count reads 0.
        Assert.Contains("value=""0"" size=""5"" name=""MyValviNixUserModify$ctl00$UserTopicNum""", B.GetPage("ValviNix_User.aspx?ActionType=UserModify&UserName=" & Name))
        B.Page = Found
        Assert.Contains("操作成功", B.Submit("ValviNix_User.aspx", "UserID", ID, "UserAction", "2", "ValviNixUserGroup", "7", "Submit_Action", "执行"))
        ' After action 2 with group 7, the member's row shows 7 in the fifth cell after the name.
        Assert.Matches("<td>" & Name & "</td>(<td>[^<]*</td>){4}<td>7</td>", B.GetPage("ValviNix_User.aspx?ActionType=UserSearch&SearchType=1"))
        M = New Browser
        ' The member can still log in, and the home page does not report UserID 0.
        Assert.Contains("登陆成功", M.Login(Name, "secret12"))
        Assert.DoesNotContain("var UserID=0;", M.GetPage("IxneTro.aspx"))
    End Sub

    <Fact>
    Public Sub DeletingMembersAwayForDaysWithNoneAwayIsDone()
        ' Both seeded members log in first, so neither counts as away for 30 days; the delete
        ' still reports success.
        For Each Member As String() In {({"alice", "alice123"}), ({"bob", "bob12345"})}
            Call New Browser().Login(Member(0), Member(1))
        Next
        Dim B As Browser = AdminTests.Admin()
        B.GetPage("ValviNix_AllDel.aspx")
        Assert.Contains("删除<b>30天内没有登陆</b>的用户数据成功", B.Post("ValviNix_AllDel.aspx", "NoLogin", "30", "Submit_NoLogin", "删除"))
    End Sub

    ''' <summary>
    ''' Checks that a bulk delete of a member's posts leaves reply counts unchanged and that a post
    ''' repair recounts them. It also checks that a UBB update rebuilds stored HTML and that
    ''' updating all boards recounts topics.
    ''' </summary>
    <Fact>
    Public Sub RepairUbbAndAllBoardsRecountsSetTopicsAndBoardsFromTheirPosts()
        Dim B As Browser = AdminTests.Admin()
        Dim Author As New Browser, Replier As New Browser
        Dim Name As String = FrontDoorTests.Register(Author, "secret12"), Other As String = FrontDoorTests.Register(Replier, "secret12")
        Author.GetPage("ValviNixNewPost.aspx?ForumID=2")
        Author.Post("ValviNixNewPost.aspx?ForumID=2", "Title", "Repair " & Name, "MyValviNixEditor", "some [b]bold[/b] words", "Expression", "1.gif", "Submit_Post", "发 表")
        Dim Topic As String = Regex.Match(Author.Page, "TopicID=(\d+)&").Groups(1).Value
        For Each Text As String In {"one", "two"}
            Replier.GetPage("ValviNixReply.aspx?ForumID=2&TopicID=" & Topic)
            Replier.Post("ValviNixReply.aspx?ForumID=2&TopicID=" & Topic, "MyValviNixEditor", Text, "Expression", "1.gif", "Submit_Post", "发 表")
        Next
        ' Deleting a member's posts leaves the reply counts as they were.
        B.GetPage("ValviNix_AllDel.aspx")
        B.Post("ValviNix_AllDel.aspx", "UserName", Other, "ForumID2", "2", "Submit_UserName", "删除")
        ' The pattern captures the number before the slash, two cells after the topic title; this
        ' is the reply count.
        Dim Replies As String = "TopicID=" & Topic & """>Repair " & Name & "</a> </td>\s*<td>.*\s*<td>(\d+)/"
        Assert.Equal("2", Regex.Match(B.GetPage("ValviNixTopicList.aspx?ForumID=2"), Replies).Groups(1).Value)
        B.GetPage("ValviNix_Update.aspx?ReAction=UpdatePost")
        ' The repair of this one topic returns a form whose next start is the topic ID plus 1, for
        ' example 41 after topic 40.
        Assert.Contains("value=""" & (CInt(Topic) + 1) & """", B.Submit("ValviNix_Update.aspx?ReAction=UpdatePost", "BeginID", Topic, "EndID", Topic, "Submit_Repair", "开始修复"))
        Assert.Equal("0", Regex.Match(B.GetPage("ValviNixTopicList.aspx?ForumID=2"), Replies).Groups(1).Value)
        ' The first Quote link on the topic page gives the ReplyID used as the UBB range.
        Dim Post As String = Regex.Match(B.GetPage("ValviNixShowPost.aspx?ForumID=2&TopicID=" & Topic), "ReplyID=(\d+)&Action=Quote").Groups(1).Value
        B.GetPage("ValviNix_Update.aspx?ReAction=UpdateUBB")
        ' The done message appears with its tags written as the escapes \x3cb\x3e and \x3c/b\x3e.
        Assert.Contains("更新完帖子\x3cb\x3e" & Post & "\x3c/b\x3e的UBB", B.Submit("ValviNix_Update.aspx?ReAction=UpdateUBB", "BeginID", Post, "EndID", Post, "Submit_UpdateUBB", "开始更新"))
        ' After the update, the post's [b] code shows as <b>.
        Assert.Contains("some <b>bold</b> words", B.GetPage("ValviNixShowPost.aspx?ForumID=2&TopicID=" & Topic))
        B.GetPage("ValviNix_Update.aspx")
        Assert.Contains("更新所有论坛版面成功", B.Post("ValviNix_Update.aspx", "Submit_UpdateAll", "更新全部数据"))
        ' The board's topic count is read after a full update, so the later check compares two
        ' recounted figures.
        Dim Topics As Integer = CInt(Regex.Match(B.GetPage("ValviNixTopicList.aspx?ForumID=2"), "主题数<b>(\d+)</b>").Groups(1).Value)
        B.GetPage("ValviNix_AllDel.aspx")
        B.Post("ValviNix_AllDel.aspx", "UserName", Name, "ForumID2", "2", "Submit_UserName", "删除")
        B.GetPage("ValviNix_Update.aspx")
        B.Post("ValviNix_Update.aspx", "Submit_UpdateAll", "更新全部数据")
        ' Removing the author's posts and then updating all boards leaves one topic fewer.
        Assert.Contains("主题数<b>" & (Topics - 1) & "</b>", B.GetPage("ValviNixTopicList.aspx?ForumID=2"))
    End Sub

    ''' <summary>
    ''' Adds two member classes, refuses a blank name, renames one class and deletes the other. The
    ''' default class 无门无派 stays.
    ''' </summary>
    <Fact>
    Public Sub MemberClassesAreAddedRenamedAndDeleted()
        Dim B As Browser = AdminTests.Admin()
        Dim Name As String = NewName("K")
        For Each Row As String In {"1", "2"}
            B.GetPage("ValviNix_UserClass.aspx?Action=Add")
            Assert.Contains("添加论坛门派成功", B.Post("ValviNix_UserClass.aspx?Action=Add", "UserClassName", Name & Row))
        Next
        B.GetPage("ValviNix_UserClass.aspx")
        Assert.Contains("请输入论坛门派名称", B.Post("ValviNix_UserClass.aspx", "UserClassName", " "))
        Dim List As String = B.GetPage("ValviNix_UserClass.aspx")
        ' The ID comes from the row's edit link, which is followed in the row by the delete link
        ' and then the name.
        Dim ID As String = Regex.Match(List, "UserClassID=(\d+)"">修改</a> \| <a[^>]*>删除</a> \| " & Name & "1<").Groups(1).Value
        Assert.Contains("value=""" & Name & "1""", B.GetPage("ValviNix_UserClass.aspx?Action=Edit&UserClassID=" & ID))
        Assert.Contains("修改论坛门派<b>[" & Name & "3]</b>成功", B.Post("ValviNix_UserClass.aspx?Action=Edit&UserClassID=" & ID, "UserClassName", Name & "3"))
        Assert.Contains("删除论坛门派成功", B.GetPage("ValviNix_UserClass.aspx?Action=Del&UserClassID=" & Regex.Match(List, "UserClassID=(\d+)"">修改</a> \| <a[^>]*>删除</a> \| " & Name & "2<").Groups(1).Value))
        List = B.GetPage("ValviNix_UserClass.aspx")
        Assert.Contains("| " & Name & "3<", List)
        Assert.DoesNotContain(Name & "2<", List)
        Assert.Contains("无门无派", List)
    End Sub

    ''' <summary>
    ''' Adds a post table and refuses the same name a second time. It then makes the new table the
    ''' default so a new topic lands in it, and afterwards restores ValviNixPost1 as the default.
    ''' </summary>
    <Fact>
    Public Sub PostTablesAreAddedAndOneMadeTheDefault()
        Dim B As Browser = AdminTests.Admin()
        Dim Name As String = NewName("ValviNixPost")
        Dim Path As String = "ValviNix_PostData.aspx?Action=DefaultTable"
        B.GetPage(Path)
        Assert.Contains("添加数据表<b>" & Name & "</b>成功", B.Post(Path, "ValviNixName", Name, "ValviNixReadMe", "测试表", "Submit_Add", "添加"))
        B.GetPage(Path)
        Assert.Contains("此数据表已经存在", B.Post(Path, "ValviNixName", Name, "ValviNixReadMe", "again", "Submit_Add", "添加"))
        Dim Member As New Browser, Word As String = NewName("w")
        FrontDoorTests.Register(Member, "secret12")
        Try
            B.GetPage(Path)
            Assert.Contains("设置默认数据表<b>" & Name & "</b>成功", B.Post(Path, "IsDefault", Name, "Submit_Default", "设为默认数据表"))
            Dim List As String = B.GetPage(Path)
            ' The last cell marks the default: 0 for ValviNixPost1, and 1 for the new table, which
            ' also shows its description and 0 posts.
            Assert.Matches("<td>ValviNixPost1</td><td>[^<]*</td><td>\d+</td><td>0</td>", List)
            Assert.Contains("<td>" & Name & "</td><td>测试表</td><td>0</td><td>1</td>", List)
            ' A topic posted now goes to that table: a search of it finds the topic.
            PostTests.NewTopic(Member, "Topic " & Word, "text " & Word)
            Member.GetPage("ValviNixSearch.aspx")
            ' Searching the new table for the word finds the topic posted after the change.
            Assert.Matches("TopicID=\d+"">Topic " & Word & "</a>", Member.Post("ValviNixSearch.aspx", "keyword", Word, "sType", "2", "pSearch", "2", "ValviNixLists", Name, "ForumID", "0"))
        Finally
            ' ValviNixPost1 is made the default again even when an assertion has failed, so later
            ' posts go to it.
            B.GetPage(Path)
            B.Post(Path, "IsDefault", "ValviNixPost1", "Submit_Default", "设为默认数据表")
        End Try
        ' That topic moved the topic numbers on past ValviNixPost1's post numbers, and a reply numbered
        ' as its own topic is quoted as the topic: a reply there puts the post numbers ahead again.
        Dim Reply As String = "ValviNixReply.aspx?ForumID=2&TopicID=" & PostTests.NewTopic(Member, "Back " & Word, "words")
        Member.GetPage(Reply)
        Member.Post(Reply, "MyValviNixEditor", "in step", "Expression", "1.gif", "Submit_Post", "发 表")
        B.GetPage("ValviNix_PostData.aspx")
        ' The transfer on the post data page runs and reports that it has finished.
        Assert.Contains("更新完测试100的数据", B.Post("ValviNix_PostData.aspx", "Submit_Move", "开始转移"))
    End Sub

    ''' <summary>
    ''' Posts an ID range to the user recount control for What. For What Grade, this uses the prefix
    ''' MyValviNixUpdateUserGrade$ctl00$ and the button Submit_ReCountGrade.
    ''' </summary>
    Private Shared Function Recount(ByVal B As Browser, ByVal What As String, ByVal BeginID As Integer, ByVal EndID As Integer) As String
        Dim Path As String = "ValviNix_Update.aspx?ActionType=UpdateUser", Prefix As String = "MyValviNixUpdateUser" & What & "$ctl00$"
        B.GetPage(Path)
        Return B.Post(Path, Prefix & "BeginID", CStr(BeginID), Prefix & "EndID", CStr(EndID), Prefix & "Submit_ReCount" & What, "开始计算")
    End Function

    ''' <summary>The number of topics that the home page shows for board 2.</summary>
    Private Shared Function BoardTopics() As String
        ' The lazy match stops at the first numeric cell after board 2's link, and that number is
        ' taken as the board's topic count.
        Return Regex.Match(New Browser().GetPage("IxneTro.aspx"), "ForumID=2"">默认版面</a>[\s\S]*?</td>\s*<td>(\d+)</td>").Groups(1).Value
    End Function

    ''' <summary>
    ''' Recounts board 2 after a bulk delete, then recounts one member's grade, money, experience
    ''' and posts.
    ''' </summary>
    <Fact>
    Public Sub RecountsSetTheBoardsAndTheMembersFigures()
        Dim B As Browser = AdminTests.Admin()
        ' A bulk delete leaves board 2 counting the deleted topic until the board is recounted.
        Dim Author As New Browser, Update As String = "ValviNix_Update.aspx?ActionType=Update&ForumID=2"
        Dim AuthorName As String = FrontDoorTests.Register(Author, "secret12")
        ' Board 2 is recounted first, so the figure read after the new topic matches the table.
        B.GetPage(Update)
        B.Post(Update, "Submit_UpdateForum", "更新版面数据")
        PostTests.NewTopic(Author, "Counted", "words")
        Dim Shown As Integer = CInt(BoardTopics())
        B.GetPage("ValviNix_AllDel.aspx")
        B.Post("ValviNix_AllDel.aspx", "UserName", AuthorName, "ForumID2", "2", "Submit_UserName", "删除")
        ' The shown count is unchanged right after the bulk delete, and it drops by one once the
        ' board is recounted.
        Assert.Equal(CStr(Shown), BoardTopics())
        B.GetPage(Update)
        Assert.Contains("更新ID号为<b>2</b>的论坛版面成功", B.Post(Update, "Submit_UpdateForum", "更新版面数据"))
        Assert.Equal(CStr(Shown - 1), BoardTopics())
        Dim Name As String = FrontDoorTests.Register(New Browser, "secret12")
        Dim Modify As String = "ValviNix_User.aspx?ActionType=UserModify&UserName=" & Name
        B.GetPage(Modify)
        ' The member is given 60 topics and 999 money and experience; the recounts below replace
        ' these figures.
        B.Submit(Modify, "UserTopicNum", "60", "UserMoney", "999", "UserExperience", "999", "Submit_Update", "修改资料")
        Dim ID As Integer = CInt(Regex.Match(B.GetPage("ValviNix_User.aspx?ActionType=UserSearch&SearchType=1"), "<td>(\d+)</td><td>" & Name & "</td>").Groups(1).Value)
        ' A start ID above the end ID is refused.
        Assert.Contains("开始用户ID必须小于结束用户ID", Recount(B, "Grade", ID, ID - 1))
        Recount(B, "Grade", ID - 1, ID)
        ' Recounting grades from ID minus 1 to ID puts the member's 60 topics at grade 2, 初级会员.
        Assert.Contains("<Option Value=""2"" Selected>初级会员</Option>", B.GetPage(Modify))
        ' The seeded settings give money 1 a login and 2 a post, experience 1 and 1; a new member has no logins.
        Recount(B, "Money", ID, ID)
        B.GetPage(Modify)
        ' With no logins and 60 counted posts, money is 60 × 2 + 0 × 1 = 120 and experience is 60
        ' × 1 = 60.
        Assert.Contains("value=""120"" size=""8"" name=""MyValviNixUserModify$ctl00$UserMoney""", B.Page)
        Assert.Contains("value=""60"" size=""8"" name=""MyValviNixUserModify$ctl00$UserExperience""", B.Page)
        Recount(B, "Post", ID, ID)
        ' The post recount counts the member's real posts, of which there are none, and resets 60
        ' to 0.
        Assert.Contains("value=""0"" size=""5"" name=""MyValviNixUserModify$ctl00$UserTopicNum""", B.GetPage(Modify))
    End Sub

    ''' <summary>
    ''' Refuses an admin without a password, then adds one tied to a member and renames it. It
    ''' grants menu rights 1,24 and signs in as the new admin to check that the menu and pages
    ''' follow those rights.
    ''' </summary>
    <Fact>
    Public Sub AdminsAreAddedEditedAndGivenMenuRights()
        Dim B As Browser = AdminTests.Admin()
        Dim Member As String = FrontDoorTests.Register(New Browser, "secret12"), Name As String = NewName("A")
        B.GetPage("ValviNix_Admin.aspx?ActionType=Add")
        Assert.Contains("请输入完整的管理员信息", B.Post("ValviNix_Admin.aspx?ActionType=Add", "AdminName", Name, "AdminPassword", "", "FrontUser", Member, "Submit", "添加"))
        B.GetPage("ValviNix_Admin.aspx?ActionType=Add")
        Assert.Contains("添加管理员<b>" & Name & "</b>成功", B.Post("ValviNix_Admin.aspx?ActionType=Add", "AdminName", Name, "AdminPassword", "adminpw1", "FrontUser", Member, "Submit", "添加"))
        Dim List As String = B.GetPage("ValviNix_Admin.aspx")
        Assert.Contains("<td>admin</td>", List)
        Dim Edit As String = "ValviNix_Admin.aspx?ActionType=Edit&AdminID=" & Regex.Match(List, "<td>(\d+)</td><td>" & Name & "</td>").Groups(1).Value
        B.GetPage(Edit)
        Assert.Contains("更新管理员<b>" & Name & "x</b>的数据成功", B.Submit(Edit, "AdminName", Name & "x", "Submit", "更新"))
        ' Press uses the same AdminID, so ...ActionType=Edit&AdminID=5 becomes
        ' ...ActionType=Press&AdminID=5.
        Dim Press As String = Edit.Replace("Edit", "Press")
        B.GetPage(Press)
        Assert.Contains("更新管理员<b>" & Name & "x</b>的权限成功", B.Post(Press, "AdminFlag", "1,24", "Submit", "保存权限"))
        Dim M As New Browser
        M.Login(Member, "secret12")
        AdminTests.SignIn(M, Name & "x", "adminpw1")
        ' With rights 1,24, the menu links the members page but not the settings page, and the
        ' pages themselves answer the same way.
        Dim Menu As String = M.GetPage("ValviNix_Index.aspx?Frame=Menu")
        Assert.Contains("<a href=""ValviNix_User.aspx"" target=""Main"">", Menu)
        Assert.DoesNotContain("ValviNix_Setting.aspx", Menu)
        Assert.Contains("所有用户", M.GetPage("ValviNix_User.aspx"))
        Assert.Contains("本页面为管理员专用", M.GetPage("ValviNix_Setting.aspx"))
    End Sub

    <Fact>
    Public Sub LockedAddressesAreRefusedUntilUnlocked()
        Dim B As Browser = AdminTests.Admin()
        ' Locks a range that leaves out the client and checks that the site still opens. It then
        ' locks the client's own address and checks that it is refused. Every lock is removed in
        ' Finally.
        Try
            B.GetPage("ValviNix_LockIP.aspx")
            Assert.Contains("限制IP<b>127.0.0.50--127.0.0.60</b>成功", B.Post("ValviNix_LockIP.aspx", "BeginIP", "127.0.0.50", "EndIP", "127.0.0.60", "Submit", "限制"))
            B.GetPage("ValviNix_LockIP.aspx")
            Assert.Contains("请输入结束IP", B.Post("ValviNix_LockIP.aspx", "BeginIP", "10.0.0.1", "EndIP", "", "Submit", "限制"))
            Assert.Contains("论坛首页", New Browser().GetPage("IxneTro.aspx"))
            B.GetPage("ValviNix_LockIP.aspx")
            B.Post("ValviNix_LockIP.aspx", "BeginIP", "127.0.0.1", "EndIP", "127.0.0.1", "Submit", "限制")
            ' Once a single-address lock covers the client, a new visitor gets the locked message
            ' instead of the home page.
            Assert.Contains("您的IP已被管理员锁定", New Browser().GetPage("IxneTro.aspx"))
            Assert.Contains("<td>127.0.0.50</td><td>127.0.0.60</td>", B.GetPage("ValviNix_LockIP.aspx"))
            Assert.Contains("<td>127.0.0.1</td><td>127.0.0.1</td>", B.Page)
        Finally
            ' Every listed lock ID is collected and posted at once, comma-joined, so no lock
            ' outlasts this test and none holds during later tests.
            Dim IDs As New List(Of String)
            For Each M As Match In Regex.Matches(B.GetPage("ValviNix_LockIP.aspx"), "name=""ID"" value=""(\d+)""")
                IDs.Add(M.Groups(1).Value)
            Next
            B.Post("ValviNix_LockIP.aspx", "ID", String.Join(",", IDs), "Submit_UnLock", "解除限制")
        End Try
        ' B.Page holds the unlock reply here, because the Finally block made the last request.
        Assert.Contains("解除限制IP", B.Page)
        Assert.Contains("论坛首页", New Browser().GetPage("IxneTro.aspx"))
    End Sub

    ''' <summary>
    ''' Adds two links, renames one and deletes the other, then checks the home page link for the
    ''' renamed one.
    ''' </summary>
    <Fact>
    Public Sub LinksAreAddedEditedDeletedAndShownOnTheHomePage()
        Dim B As Browser = AdminTests.Admin()
        Dim Name As String = NewName("L")
        For Each Row As String In {"1", "2"}
            B.GetPage("ValviNix_Link.aspx")
            ' The post carries no ActionType, so the host page treats it as an add and gives the
            ' link LinkID 0.
            Assert.Contains("保存友情链接<b>" & Name & Row & "</b>成功", B.Post("ValviNix_Link.aspx", "LinkName", Name & Row, "LinkReadMe", "介绍", "LinkUrl", "http://" & Name & Row & ".example/", "LogoUrl", ""))
        Next
        Dim List As String = B.GetPage("ValviNix_Link.aspx")
        Dim Edit As String = "ValviNix_Link.aspx?ActionType=Edit&LinkID=" & Regex.Match(List, "<td>(\d+)</td><td>" & Name & "1</td>").Groups(1).Value
        B.GetPage(Edit)
        ' Only LinkName is changed; the rest of the edit form is posted as it was loaded.
        Assert.Contains("成功", B.Submit(Edit, "LinkName", Name & "3"))
        Assert.Contains("成功", B.GetPage("ValviNix_Link.aspx?ActionType=Del&LinkID=" & Regex.Match(List, "<td>(\d+)</td><td>" & Name & "2</td>").Groups(1).Value))
        Dim Home As String = New Browser().GetPage("IxneTro.aspx")
        ' The home link shows the name, and its title holds the name and the introduction joined
        ' by ---.
        Assert.Contains("<a href=""http://" & Name & "1.example/"" Target=""_blank"" Title=""" & Name & "3---介绍"">" & Name & "3</a>", Home)
        Assert.DoesNotContain(Name & "2", Home)
    End Sub

    ''' <summary>
    ''' Checks that the host pages appear in the admin menu and are refused to a member. It then
    ''' runs the bulk delete and move forms through refused and accepted inputs.
    ''' </summary>
    <Fact>
    Public Sub BulkDeleteAndMoveRefuseMistakesAndTheHostPagesAreInTheMenuForAdminsOnly()
        Dim B As Browser = AdminTests.Admin()
        Dim Menu As String = B.GetPage("ValviNix_Index.aspx?Frame=Menu")
        Dim Member As New Browser
        Member.Login("alice", "alice123")
        For Each Page As String In {"ValviNix_Admin.aspx", "ValviNix_LockIP.aspx", "ValviNix_Link.aspx", "ValviNix_AllDel.aspx", "ValviNix_AllMove.aspx"}
            Assert.Contains("<a href=""" & Page & """ target=""Main"">", Menu)
            Assert.Contains("本页面为管理员专用", Member.GetPage(Page))
        Next
        Assert.Contains("<a href=""ValviNix_SystemInfo.aspx"" target=""Main"">", Menu)
        Assert.Contains("您的IP：127.0.0.1", B.GetPage("ValviNix_SystemInfo.aspx"))
        Dim Poster As New Browser
        Dim Name As String = FrontDoorTests.Register(Poster, "secret12")
        Dim Topic As String = PostTests.NewTopic(Poster, "Bulk " & Name, "words")
        ' Each row holds the form field, the value and the expected text. The rows cover a
        ' non-integer day count, 3650 days, an admin's name, an unknown name and the poster's
        ' name.
        For Each Row As String() In {({"TimeLimited", "many", "请指定正确的参数"}), ({"TimeLimited", "3650", "删除<b>3650天前</b>的帖子数据成功"}), ({"UserName", "admin", "版主以上级别"}), ({"UserName", Name & "z", "没有你要删除的用户"}), ({"UserName", Name, "删除用户<b>" & Name & "</b>的帖子数据成功"})}
            B.GetPage("ValviNix_AllDel.aspx")
            ' Both ForumID and ForumID2 are sent, so the board box of either form is set.
            Assert.Contains(Row(2), B.Post("ValviNix_AllDel.aspx", Row(0), Row(1), "ForumID", "2", "ForumID2", "2", "Submit_" & Row(0), "删除"))
        Next
        ' Once the poster's posts are deleted, the topic page reports the topic as gone.
        Assert.Contains("该帖子可能已经被锁定或者已经被管理员删除。", B.GetPage("ValviNixShowPost.aspx?ForumID=2&TopicID=" & Topic))
        Topic = PostTests.NewTopic(Poster, "Bulk " & Name, "words")
        ' Each row holds the field, value, old board, new board and expected text. Moving from
        ' board 1 to board 1 is refused.
        For Each Row As String() In {({"TimeLimited", "3650", "1", "2", "移动<b>3650天前</b>的帖子数据成功"}), ({"TimeLimited", "3650", "1", "1", "不能在同一版面进行移动操作"}), ({"UserName", Name & "z", "2", "3", "没有你要移动的用户"}), ({"UserName", Name, "2", "3", "移动用户<b>" & Name & "</b>的帖子数据成功"})}
            B.GetPage("ValviNix_AllMove.aspx")
            ' Both the OldForumID/NewForumID pair and the OldForumID1/NewForumID1 pair are sent,
            ' so whichever form is submitted has its boards set.
            Assert.Contains(Row(4), B.Post("ValviNix_AllMove.aspx", Row(0), Row(1), "OldForumID", Row(2), "NewForumID", Row(3), "OldForumID1", Row(2), "NewForumID1", Row(3), "Submit_" & Row(0), "移动"))
        Next
        ' The poster's second topic, moved from board 2, is listed in board 3.
        Assert.Contains("TopicID=" & Topic & """>", B.GetPage("ValviNixTopicList.aspx?ForumID=3"))
    End Sub
End Class
