Imports System.Net

''' <summary>
''' The front door: the home page for a guest, registering, logging in (page and quick login),
''' logging out and choosing a skin, driven as a browser would.
''' </summary>
Public Class FrontDoorTests
    ''' <summary>Registers a member with a fresh name through the sign-up form; returns the name.</summary>
    Public Shared Function Register(ByVal B As Browser, ByVal Password As String, Optional ByVal UserName As String = Nothing) As String
        If UserName Is Nothing Then UserName = "m" & Guid.NewGuid().ToString("N").Substring(0, 12)
        ' GET first so that Post carries the sign-up form's hidden fields.
        B.GetPage("ValviNixUserReg.aspx")
        ' The email is built from the name, so a fresh name also gives a fresh email. The name is
        ' returned even when sign-up is refused, and callers read B.Page for the outcome.
        B.Post("ValviNixUserReg.aspx", "UserName", UserName, "UserPassword", Password, "UserChkPassword", Password, "UserSex", "1",
               "UserQuestion", "pet name", "UserAnswer", "rex", "UserEmail", UserName & "@example.com", "UserFace", "Images/Face/1.gif", "Submit_Reg", "注册")
        Return UserName
    End Function

    Private Shared Function IsMember(ByVal Page As String) As Boolean
        ' A page counts as a member's when neither guest marker is present: UserID 0 and the
        ' quick-login box.
        Return Not Page.Contains("var UserID=0;") AndAlso Not Page.Contains("快速登录")
    End Function

    <Fact>
    Public Sub GuestOpensTheForum()
        Dim B As New Browser
        ' The site root answers with a page that sends the browser on to IxneTro.aspx.
        Assert.Contains("URL=IxneTro.aspx", B.GetPage(""))
        For Each Path As String In {"IxneTro.aspx", "Index1.aspx"}
            Dim Page As String = B.GetPage(Path)
            Assert.Contains("默认分类", Page)
            Assert.Contains("ValviNixTopicList.aspx?ForumID=2"">默认版面</a>", Page)
            Assert.Contains("会员总数：", Page)
            Assert.Contains("快速登录", Page)
            Assert.Contains("var UserID=0;", Page)
        Next
    End Sub

    <Fact>
    Public Sub NewMemberRegistersAndLogsIn()
        Dim B As New Browser
        Assert.Contains("注册即表示您同意", B.GetPage("ValviNixUserReg.aspx"))
        Dim Name As String = Register(B, "secret12")
        Assert.Contains("你已经成功注册为本论坛用户。", B.Page)
        Assert.True(IsMember(B.GetPage("IxneTro.aspx")))
        Dim Other As New Browser
        Assert.Contains("登陆成功", Other.Login(Name, "secret12"))
        Assert.True(IsMember(Other.GetPage("IxneTro.aspx")))
    End Sub

    <Fact>
    Public Sub ClosedRegistrationShowsItsMessage()
        Dim Admin As Browser = AdminTests.Admin()
        Admin.GetPage("ValviNix_Setting.aspx")
        ' Default_Setting5 0 closes registration. The Finally block sets it back to 1, so later
        ' tests can still register if an assert fails. Tests run one at a time, so no other test
        ' sees it closed.
        Admin.Submit("ValviNix_Setting.aspx", "Default_Setting5", "0")
        Try
            Dim Page As String = New Browser().GetPage("ValviNixUserReg.aspx")
            Assert.Contains("本论坛不允许新用户注册", Page)
            Assert.DoesNotContain("注册即表示您同意", Page)
        Finally
            ' The form is reloaded before the restoring Submit, because Submit posts the current
            ' Page.
            Admin.GetPage("ValviNix_Setting.aspx")
            Admin.Submit("ValviNix_Setting.aspx", "Default_Setting5", "1")
        End Try
    End Sub

    <Fact>
    Public Sub SignUpRefusesShortAndTakenNames()
        Dim B As New Browser
        ' "q" is one character, under the two-character minimum.
        Register(B, "secret12", "q")
        Assert.Contains("请输入您的用户名(长度不能大于20小于2)。", B.Page)
        Register(B, "secret12", "alice")
        Assert.Contains("您填写的用户名或者Email地址已经被注册。", B.Page)
    End Sub

    <Fact>
    Public Sub MemberLogsInAndWrongPasswordIsRefused()
        Dim B As New Browser
        Assert.Contains("您的用户名并不存在，或者您的密码错误", B.Login("alice", "wrong-one"))
        ' A refused login leaves no IxneTro cookie.
        Assert.Null(B.Cookies.GetCookies(New Uri(Browser.BaseUrl))("IxneTro"))
        Assert.Contains("登陆成功", B.Login("alice", "alice123"))
        ' After login, the IxneTro cookie value holds ValviNixUserName=alice& among its pairs.
        Assert.Contains("ValviNixUserName=alice&", B.Cookies.GetCookies(New Uri(Browser.BaseUrl))("IxneTro").Value)
        Assert.True(IsMember(B.GetPage("ValviNixLogin.aspx")))
        ' Another member logging in on the same browser becomes that member, not the session's last one.
        B.Login("bob", "bob12345")
        Assert.Contains("ValviNixUserName=bob&", B.Cookies.GetCookies(New Uri(Browser.BaseUrl))("IxneTro").Value)
    End Sub

    <Fact>
    Public Sub QuickLoginOnTheHomePage()
        Dim B As New Browser
        B.GetPage("IxneTro.aspx")
        ' The home page's quick login takes the same fields as the login page and gives the same
        ' success message.
        Assert.Contains("登陆成功", B.Post("IxneTro.aspx", "UserName", "bob", "UserPassword", "bob12345", "CookieDate", "0", "UserHidden", "2", "Submit_Login", "登录"))
        Assert.True(IsMember(B.GetPage("IxneTro.aspx")))
    End Sub

    <Fact>
    Public Sub LogOutMakesAGuestAgain()
        Dim B As New Browser
        Register(B, "secret12")
        Assert.True(IsMember(B.GetPage("IxneTro.aspx")))
        Dim Page As String = B.GetPage("ValviNixLogOut.aspx")
        Assert.Contains("快速登录", Page)
        Assert.Contains("var UserID=0;", Page)
        ' Logging out removes the IxneTro cookie as well as showing the guest page.
        Assert.Null(B.Cookies.GetCookies(New Uri(Browser.BaseUrl))("IxneTro"))
    End Sub

    <Fact>
    Public Sub ChoosingASkinSetsItsCookieAndOpensHome()
        Dim B As New Browser
        ' The green skin's ID is read from the skin picker. It is "" if that option is missing.
        Dim SkinID As String = Text.RegularExpressions.Regex.Match(B.GetPage("IxneTro.aspx"), "<option value=""(\d+)"">绿色模板</option>").Groups(1).Value
        Dim Page As String = B.GetPage("ValviNixSkinSelect.aspx?SkinID=" & SkinID)
        ' The chosen skin's stylesheet and colour variable are in the page that comes back.
        Assert.Contains("href=""Skins/Default/green.css""", Page)
        Assert.Contains("var IxneTroColors='#E0F0D8';", Page)
        Page = B.GetPage("ValviNixSkinSelect.aspx?SkinID=1")
        Assert.Contains("默认版面", Page)
        Assert.Contains("href=""Skins/Default/style.css""", Page)
        ' Choosing SkinID 1 returns to the default stylesheet and stores "1" in the ValviNixSkin
        ' cookie.
        Assert.Equal("1", B.Cookies.GetCookies(New Uri(Browser.BaseUrl))("ValviNixSkin").Value)
    End Sub
End Class
