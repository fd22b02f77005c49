Imports System.Text.RegularExpressions
Imports System.Web

''' <summary>
''' The admin area as the seeded admin runs it: front login, then the admin sign-in with the code
''' shown on the page, then the pages of the admin frame.
''' </summary>
Public Class AdminTests
    ''' <summary>
    ''' The admin login page is loaded first for two reasons. Post sends the hidden fields of the
    ''' current Page, and the shown code is read from that same page. With the If(Code, …) form, any
    ''' Code that is passed wins, including "0" or "". Only Nothing makes it take the digits after
    ''' VerifyCodeShow"&gt;. If no such digits appear, Groups(1).Value is "". The page returned is
    ''' the one the login post answers with.
    ''' </summary>
    Public Shared Function SignIn(ByVal B As Browser, Optional ByVal UserName As String = "admin", Optional ByVal Password As String = "admin123", Optional ByVal Code As String = Nothing) As String
        B.GetPage("ValviNix_Login.aspx")
        Return B.Post("ValviNix_Login.aspx", "UserName", UserName, "Password", Password, "VerifyCode", If(Code, Regex.Match(B.Page, "VerifyCodeShow"">(\d+)").Groups(1).Value))
    End Function

    ''' <summary>A browser signed in on the front end and in the admin area as the seeded admin.</summary>
    Public Shared Function Admin() As Browser
        ' The order matters here: the front-end login comes first, then the admin sign-in. Both
        ' are made on the same browser, so one cookie container holds both.
        Dim B As New Browser
        B.Login("admin", "admin123")
        SignIn(B)
        Return B
    End Function

    <Fact>
    Public Sub SignInNeedsTheCodeAndPasswordAndRefusesMembers()
        Dim B As New Browser
        B.Login("admin", "admin123")
        ' Each SignIn reloads the login page, so every attempt reads a freshly shown code. Only
        ' the code is wrong here, and the reply is the code-mismatch message.
        Assert.Contains("确认码和系统产生的不一致", SignIn(B, Code:="0"))
        ' The code is right but the password is wrong: the username-and-password message.
        Assert.Contains("用户名和密码不正确", SignIn(B, Password:="admin124"))
        ' An empty password gets the prompt to enter a username or password.
        Assert.Contains("请输入您的用户名或密码", SignIn(B, Password:=""))
        ' After the three refused attempts, the admin index still answers with the admin-only
        ' notice.
        Assert.Contains("本页面为管理员专用", B.GetPage("ValviNix_Index.aspx"))
        ' A correct sign-in answers with the frameset whose Main frame opens
        ' ValviNix_Main.aspx?Action=Main.
        Assert.Contains("<frame name=""Main"" src=""ValviNix_Main.aspx?Action=Main"">", SignIn(B))
        Assert.Contains("数据库管理", B.GetPage("ValviNix_Data.aspx"))
        Dim Member As New Browser
        Member.Login("alice", "alice123")
        ' SignIn still uses the default admin/admin123 here. The refusal therefore comes from
        ' alice being the one logged in on the front end, not from the credentials.
        Assert.Contains("不是系统管理员", SignIn(Member))
        ' Every admin page gives a front-end member only the admin-only notice, and that includes
        ' a menu delete request.
        For Each Page As String In {"ValviNix_Index.aspx", "ValviNix_Setting.aspx", "ValviNix_Quick.aspx", "ValviNix_Event.aspx", "ValviNix_Data.aspx", "ValviNix_Menu.aspx?ActionType=Del&MenuID=1"}
            Assert.Contains("本页面为管理员专用", Member.GetPage(Page))
        Next
    End Sub

    <Fact>
    Public Sub SignOutMakesTheAdminPagesRefuseAgain()
        Dim B As Browser = Admin()
        Assert.Contains("论坛统计", B.GetPage("ValviNix_Main.aspx?Action=Main"))
        ' Logging out is a plain GET. Afterwards, settings are refused again and Main shows the
        ' admin login.
        B.GetPage("ValviNix_Logout.aspx")
        Assert.Contains("本页面为管理员专用", B.GetPage("ValviNix_Setting.aspx"))
        Assert.Contains("管理登录", B.GetPage("ValviNix_Main.aspx?Action=Main"))
    End Sub

    <Fact>
    Public Sub FrameMenuListsTheAdminsPagesIntoMain()
        ' Frame=Menu on the index page returns the left menu frame. Its links open in the Main
        ' frame.
        Dim Menu As String = Admin().GetPage("ValviNix_Index.aspx?Frame=Menu")
        Assert.Contains("<p><b>常规设置</b><br><a href=""ValviNix_Main.aspx"" target=""Main"">管理首页</a>", Menu)
        Assert.Contains("<a href=""ValviNix_Event.aspx"" target=""Main"">论坛日志</a>", Menu)
        ' The menu never links back to the frameset page itself.
        Assert.DoesNotContain("ValviNix_Index.aspx", Menu)
    End Sub

    <Fact>
    Public Sub MainShowsFiguresLicenceAndCreditsOrHelp()
        Dim B As Browser = Admin()
        Dim Main As String = B.GetPage("ValviNix_Main.aspx?Action=Main")
        Assert.Matches("注册用户</td><td>\d+</td>", Main)
        Assert.Contains("授权给", Main)
        Assert.Contains("系统设计", Main)
        Assert.Contains("管理帮助", B.GetPage("ValviNix_Main.aspx"))
    End Sub

    <Fact>
    Public Sub MessageListsSuccessesAndErrors()
        Dim B As New Browser
        ' A fresh browser with no login is enough here. The comma-separated SucMessages or
        ' ErrMessages become list items. MessageType 1 gives the success heading and 0 gives the
        ' failure heading.
        Assert.Contains("<b>操作成功</b><ul><li>one</li><li>two</li></ul>", B.GetPage("ValviNix_Message.aspx?MessageType=1&SucMessages=one,two"))
        Assert.Contains("<b>操作失败</b><ul><li>bad</li><li>worse</li></ul>", B.GetPage("ValviNix_Message.aspx?MessageType=0&ErrMessages=bad,worse"))
    End Sub

    <Fact>
    Public Sub SettingsShowAndSaveToTheFrontEnd()
        Dim B As Browser = Admin()
        B.GetPage("ValviNix_Setting.aspx")
        Assert.Contains("value=""IxneTro"" name=""Default_Info0""", B.Page)
        Dim Text As String = "Copyright Test " & Guid.NewGuid.ToString("N")
        ' Submit posts the whole settings form as shown, with only Default_Copyright changed.
        Assert.Contains("论坛基本信息设置成功", B.Submit("ValviNix_Setting.aspx", "Default_Copyright", Text))
        Assert.Contains(Text, New Browser().GetPage("IxneTro.aspx"))
        ' A comma typed into a box stays in that box's own slot.
        Dim Emails As String = Regex.Match(B.GetPage("ValviNix_Setting.aspx"), "value=""([^""]*)"" name=""Default_Setting17""").Groups(1).Value
        B.Submit("ValviNix_Setting.aspx", "Default_Info9", "备,用", "Default_Setting17", "spam.invalid,junk.invalid")
        Assert.Contains("value=""备用"" name=""Default_Info9""", B.GetPage("ValviNix_Setting.aspx"))
        ' Both commas are dropped rather than moved: "备,用" reads back as "备用", and the two
        ' addresses join into "spam.invalidjunk.invalid".
        Assert.Contains("value=""spam.invalidjunk.invalid"" name=""Default_Setting17""", B.Page)
        B.Submit("ValviNix_Setting.aspx", "Default_Setting17", HttpUtility.HtmlDecode(Emails))
    End Sub

    <Fact>
    Public Sub BadWordsPointsAndTextsSaveOrShow()
        Dim B As Browser = Admin()
        B.GetPage("ValviNix_BadWords.aspx")
        Assert.Contains("论坛过滤字符设置成功", B.Submit("ValviNix_BadWords.aspx", "TxtBadWords", "fuck|shit|darn"))
        Assert.Contains("value=""fuck|shit|darn""", B.GetPage("ValviNix_BadWords.aspx"))
        B.GetPage("ValviNix_Wealth.aspx?ForumID=2")
        Assert.Contains("<option selected=""selected"" value=""2"">", B.Page)
        ' "1,000" is saved as 1000: the comma is removed, not treated as a separator.
        B.Submit("ValviNix_Wealth.aspx?ForumID=2", "Default_UserSetting2", "1,000")
        Assert.Contains("value=""1000"" name=""Default_UserSetting2""", B.GetPage("ValviNix_Wealth.aspx?ForumID=2"))
        Assert.Contains("论坛用户积分设置成功", B.Submit("ValviNix_Wealth.aspx?ForumID=2", "Default_UserSetting2", "7"))
        Assert.Contains("value=""7"" name=""Default_UserSetting2""", B.GetPage("ValviNix_Wealth.aspx?ForumID=2"))
        ' Without ForumID, the Wealth page still shows 2. The 7 saved for forum 2 did not change
        ' this page's value.
        Assert.Contains("value=""2"" name=""Default_UserSetting2""", B.GetPage("ValviNix_Wealth.aspx"))
        Assert.Contains("论坛用户积分设置成功", B.Post("ValviNix_Wealth.aspx", "Default_UserSetting2", "8"))
        Assert.Contains("value=""2"" name=""Default_UserSetting2""", B.GetPage("ValviNix_Wealth.aspx"))
        ' Each FileName shows its stored text, and the mail and message bodies keep their {$…$}
        ' placeholders.
        Assert.Contains("注册即表示您同意", B.GetPage("ValviNix_BeginInfo.aspx?FileName=RegText"))
        Assert.Contains("{$UserPassword$}", B.GetPage("ValviNix_BeginInfo.aspx?FileName=RegMailBody"))
        Assert.Contains("{$Sender$}", B.GetPage("ValviNix_BeginInfo.aspx?FileName=SmsBody"))
    End Sub

    <Fact>
    Public Sub MenuRowsAreListedByClassAddedModifiedAndDeleted()
        Dim B As Browser = Admin()
        ' The unique eight-hex-digit name keeps these rows apart from rows made by other runs.
        Dim Name As String = "M" & Guid.NewGuid.ToString("N").Substring(0, 8)
        For Each Row As String In {"A", "B"}
            ' The class list's own form comes first on the page: the menu form alone is submitted.
            B.GetPage("ValviNix_Menu.aspx?ActionType=Add")
            ' IndexOf returns -1 when no Form1 is present, and Substring(-1) throws, so a changed
            ' page fails here.
            B.Page = B.Page.Substring(B.Page.IndexOf("id=""Form1"""))
            ' Both rows share MenuUrl, MenuKey 7 and class 3. Only the trailing A or B tells them
            ' apart.
            Assert.Contains("添加论坛菜单", B.Submit("ValviNix_Menu.aspx?ActionType=Add", "MenuName", Name & Row, "MenuUrl", "ValviNix_" & Name & ".aspx", "MenuKey", "7", "ClassOrders", "3", "Submit", "提交"))
        Next
        B.GetPage("ValviNix_Menu.aspx?ActionType=Add")
        ' A non-numeric MenuKey is refused with the "must be a number" message.
        Assert.Contains("菜单关键代码必须为数字", B.Post("ValviNix_Menu.aspx?ActionType=Add", "MenuName", Name, "MenuKey", "x", "IsShow", "1", "ClassOrders", "3", "Submit", "提交"))
        ' The class-3 list shows the new rows but not ValviNix_Setting.aspx.
        Dim List As String = B.GetPage("ValviNix_Menu.aspx?ClassOrders=3")
        Assert.Contains(Name & "B", List)
        Assert.DoesNotContain("ValviNix_Setting.aspx", List)
        ' The ID is taken from the digits cell right before the NameA name cell.
        Dim ID As String = Regex.Match(List, "<td>(\d+)</td><td>" & Name & "A<").Groups(1).Value
        B.GetPage("ValviNix_Menu.aspx?ActionType=MenuModify&MenuID=" & ID)
        ' The modify reply echoes the new name, NameC. IsShow 0 saves the row as hidden.
        Assert.Contains("修改论坛菜单<b>" & Name & "C</b>成功", B.Submit("ValviNix_Menu.aspx?ActionType=MenuModify&MenuID=" & ID, "MenuName", Name & "C", "IsShow", "0", "Submit", "提交"))
        Assert.Contains("删除论坛菜单<b>" & ID & "</b>成功", B.GetPage("ValviNix_Menu.aspx?ActionType=Del&MenuID=" & ID))
        List = B.GetPage("ValviNix_Menu.aspx?ClassOrders=3")
        Assert.DoesNotContain(Name & "C", List)
        Assert.Contains(Name & "B", List)
    End Sub

    <Fact>
    Public Sub ShortcutsAreTheAdminsOwnAndShowInTheBar()
        Dim B As Browser = Admin()
        Dim Name As String = "Q" & Guid.NewGuid.ToString("N").Substring(0, 8)
        For Each Row As String In {"A", "B"}
            B.GetPage("ValviNix_Quick.aspx?ActionType=Add")
            ' Each row gets its own QuickUrl, ending in NameA or NameB, so the two links can be
            ' told apart in the menu bar.
            Assert.Contains("添加论坛快捷方式", B.Post("ValviNix_Quick.aspx?ActionType=Add", "QuickName", Name & Row, "QuickUrl", "ValviNix_Event.aspx?" & Name & Row, "QuickPic", "q.gif", "PicWidth", "20", "PicHeight", "20", "QuickTitle", Name, "Submit", "提交"))
        Next
        B.GetPage("ValviNix_Quick.aspx?ActionType=Add")
        ' PicWidth "wide" is refused with the "number less than 255" message.
        Assert.Contains("快捷方式图片宽度必须为小于255的数字", B.Post("ValviNix_Quick.aspx?ActionType=Add", "QuickName", Name, "QuickUrl", "x", "QuickPic", "q.gif", "PicWidth", "wide", "PicHeight", "20", "Submit", "提交"))
        ' The lazy .*? runs from the NameB cell to the first QuickID= after it. Without
        ' Singleline, that link must be on the same line.
        Dim ID As String = Regex.Match(B.GetPage("ValviNix_Quick.aspx"), Name & "B</td>.*?QuickID=(\d+)").Groups(1).Value
        B.GetPage("ValviNix_Quick.aspx?ActionType=Modify&QuickID=" & ID)
        ' Submit keeps the shortcut's other fields and changes only QuickUrl.
        Assert.Contains("修改论坛快捷方式", B.Submit("ValviNix_Quick.aspx?ActionType=Modify&QuickID=" & ID, "QuickUrl", "ValviNix_Event.aspx?" & Name & "C", "Submit", "提交"))
        ' The changed shortcut shows in the menu frame as a link into Main.
        Assert.Contains("<a href=""ValviNix_Event.aspx?" & Name & "C"" target=""Main"">", B.GetPage("ValviNix_Index.aspx?Frame=Menu"))
        Assert.Contains("删除论坛快捷方式", B.GetPage("ValviNix_Quick.aspx?ActionType=Del&QuickID=" & ID))
        ' Deleting the same QuickID a second time reports failure.
        Assert.Contains("失败", B.GetPage("ValviNix_Quick.aspx?ActionType=Del&QuickID=" & ID))
        Dim Bar As String = B.GetPage("ValviNix_Index.aspx?Frame=Menu")
        Assert.DoesNotContain(Name & "C", Bar)
        Assert.Contains("ValviNix_Event.aspx?" & Name & "A", Bar)
    End Sub

    <Fact>
    Public Sub LogsArePagedDeletedAndClearedByType()
        Dim B As Browser = Admin()
        Dim Saves As Integer = 0
        Do
            B.GetPage("ValviNix_BadWords.aspx")
            B.Submit("ValviNix_BadWords.aspx")
            Saves += 1
        Loop Until Saves >= 2 AndAlso CInt(Regex.Match(B.GetPage("ValviNix_Event.aspx?LogType=1"), "日志数<b>(\d+)").Groups(1).Value) > 20
        Assert.Matches("name=""LogID"" value=""\d+""", B.GetPage("ValviNix_Event.aspx?LogType=1&Page=2"))
        ' LogType=0 lists every type. The pattern picks out the checkbox IDs of admin's bad-word
        ' entries.
        Dim IDs As MatchCollection = Regex.Matches(B.GetPage("ValviNix_Event.aspx?LogType=0"), "value=""(\d+)""></td><td>\d+</td><td>admin</td><td>更新论坛过滤字符设置<")
        ' The two IDs go as one comma-joined LogID value.
        Assert.Contains("删除论坛日志成功", B.Post("ValviNix_Event.aspx?LogType=0", "LogID", IDs(0).Groups(1).Value & "," & IDs(1).Groups(1).Value, "Submit_Del", "删 除"))
        Dim All As String = B.GetPage("ValviNix_Event.aspx?LogType=0")
        Assert.DoesNotContain("value=""" & IDs(0).Groups(1).Value & """", All)
        Assert.DoesNotContain("value=""" & IDs(1).Groups(1).Value & """", All)
        B.GetPage("ValviNix_Event.aspx?LogType=5")
        ' The delete button with no LogID asks which log to delete.
        Assert.Contains("请指定你所要删除的日志", B.Post("ValviNix_Event.aspx?LogType=5", "Submit_Del", "删 除"))
        B.GetPage("ValviNix_Event.aspx?LogType=5")
        Assert.Contains("清空论坛日志成功", B.Post("ValviNix_Event.aspx?LogType=5", "Submit_Del", "清空日志"))
        Assert.Contains("更新论坛过滤字符设置", B.GetPage("ValviNix_Event.aspx?LogType=1"))
    End Sub
End Class
