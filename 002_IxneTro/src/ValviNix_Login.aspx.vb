Imports System.Web.Security

''' <summary>
''' Admin login page: a first visit shows a four-digit confirmation code kept in
''' Session("VerifyCode"), and the postback checks that code, the user name and the password before
''' the data layer authenticates.
''' </summary>
Public Class ValviNix_Login
    Inherits System.Web.UI.Page

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents LitForum_Name As System.Web.UI.WebControls.Literal
    Protected WithEvents VerifyCodeShow As System.Web.UI.WebControls.Label
    Protected WithEvents TabLogin As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents MyValviNixMessage As IxneTro.Controls.ValviNixMessage
    Protected WithEvents LitLoginForumName As System.Web.UI.WebControls.Literal

    'NOTE: 以下占位符声明是 Web 窗体设计器所必需的。
    '不要删除或移动它。
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: 该方法调用是 Web 窗体设计器所必需的
        '不要使用代码编辑器修改它。
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置用户代码以初始化页面
        Response.Expires = -1
        Response.ExpiresAbsolute = Now()
        Response.CacheControl = "no-cache"

        MyValviNixMessage.Visible = False

        Dim MyValviNixForumConfig As New IxneTro.ValviNixCheck.ForumConfig("未知")

        LitForum_Name.Text = MyValviNixForumConfig.CIxneTro.Default_Info(0)
        LitLoginForumName.Text = MyValviNixForumConfig.CIxneTro.Default_Info(0)

        If IsPostBack Then
            ' Only postbacks are validated. The Boolean result is not used here, because a
            ' successful login leaves the page by redirect.
            ValviNixChkLogin(MyValviNixForumConfig)
        Else
            ' Seeding from Timer (seconds since midnight) gives Rnd a different sequence on each
            ' load.
            Randomize(Timer)

            ' Rnd lies in [0,1), so 8999 * Rnd() + 1000 lies in [1000, 9999) and the Integer
            ' conversion rounds it. For example, Rnd 0.5 gives 5499.5, which rounds to 5500, so
            ' the code always has four digits.
            Dim rnum As Integer = (8999 * Rnd() + 1000)
            ' The code is stored as a string because the postback compares it as text with the
            ' trimmed form field.
            Session("VerifyCode") = rnum.ToString()
            Session.Timeout = 45

            VerifyCodeShow.Text = rnum.ToString()
        End If

        MyValviNixForumConfig = Nothing
    End Sub

    Private Function ValviNixChkLogin(ByVal ForumConfig As IxneTro.ValviNixCheck.ForumConfig) As Boolean
        Dim ValviNixHasErr As Boolean = False

        Dim IHDLabMessages As New IxneTro.Components.ValviNixMessages()
        Dim MyValviNixMessageCom As IxneTro.Components.ValviNixMessage

        ' Login needs a logged-in forum user first. Without one, only this message shows, no field
        ' is checked and the session code is not cleared.
        If ForumConfig.ValviNixUser.UserID <= 0 Then
            MyValviNixMessage.MessageType = 0
            MyValviNixMessage.ErrTemplate = ForumConfig.ValviNixSkin.Template & "ValviNixError.ascx"
            ValviNixHasErr = True

            MyValviNixMessageCom = New IxneTro.Components.ValviNixMessage
            MyValviNixMessageCom.Message = "您没有登陆或者您不是系统管理员。"
            IHDLabMessages.Add(MyValviNixMessageCom)

            MyValviNixMessage.DataSource = IHDLabMessages
            MyValviNixMessage.Visible = True
        Else
            Dim strAdminName As String
            Dim strAdminPassword As String

            strAdminName = Request.Form("UserName").Replace("'", "").Trim()

            ' HashPasswordForStoringInConfigFile returns the 32-character hexadecimal MD5 hash.
            ' Mid(…, 9, 16) keeps characters 9 to 24, lowercased, and only this 16-character slice
            ' reaches the data layer.
            strAdminPassword = LCase(Mid(FormsAuthentication.HashPasswordForStoringInConfigFile(Request.Form("Password"), "md5"), 9, 16))

            ' The code checks run in order: empty field, then no code in Session, then a mismatch.
            ' At most one of these three messages is added.
            If Request.Form("VerifyCode") = "" Then
                ValviNixHasErr = True

                MyValviNixMessageCom = New IxneTro.Components.ValviNixMessage
                MyValviNixMessageCom.Message = "请返回输入确认码。<li><b>返回后请刷新登陆页面后重新输入正确的信息。</b>"
                IHDLabMessages.Add(MyValviNixMessageCom)
            Else
                ' An empty or missing Session entry means the code was already used by an earlier
                ' postback (see the reset below) or the session ended.
                If Session("VerifyCode") = "" Then
                    ValviNixHasErr = True

                    MyValviNixMessageCom = New IxneTro.Components.ValviNixMessage
                    MyValviNixMessageCom.Message = "请不要重复提交，如需重新登陆请返回登陆页面。<li><b>返回后请刷新登陆页面后重新输入正确的信息。</b>"
                    IHDLabMessages.Add(MyValviNixMessageCom)
                ElseIf CStr(Session("VerifyCode")) <> Request.Form("VerifyCode").Trim() Then
                    ValviNixHasErr = True

                    MyValviNixMessageCom = New IxneTro.Components.ValviNixMessage
                    MyValviNixMessageCom.Message = "您输入的确认码和系统产生的不一致，请重新输入。<li><b>返回后请刷新登陆页面后重新输入正确的信息。</b>"
                    IHDLabMessages.Add(MyValviNixMessageCom)
                End If
            End If

            ' The code is cleared whatever the outcome, so each displayed code allows one attempt
            ' and the page must be reloaded to get a new one, as the messages tell the user.
            Session("VerifyCode") = ""

            ' This check runs apart from the code checks, so name/password errors and code errors
            ' are reported together.
            If strAdminName = "" Or Request.Form("Password") = "" Then
                ValviNixHasErr = True

                MyValviNixMessageCom = New IxneTro.Components.ValviNixMessage
                MyValviNixMessageCom.Message = "请输入您的用户名或密码。<li><b>返回后请刷新登陆页面后重新输入正确的信息。</b>"
                IHDLabMessages.Add(MyValviNixMessageCom)
            End If

            If ValviNixHasErr Then

                MyValviNixMessage.MessageType = 0
                MyValviNixMessage.ErrTemplate = ForumConfig.ValviNixSkin.Template & "ValviNixError.ascx"
                MyValviNixMessage.DataSource = IHDLabMessages
                MyValviNixMessage.Visible = True

            Else
                ' The admin name, the hashed password slice and the current forum user's name go
                ' to ValviNix_Login. True redirects to the admin index, which ends this response.
                Dim ValviNixAdmin As New IxneTro.Components.ValviNixAdmin
                ValviNixAdmin.AdminName = strAdminName
                ValviNixAdmin.AdminPassword = strAdminPassword
                ValviNixAdmin.FrontUser = ForumConfig.ValviNixUser.UserName
                If Not ForumConfig.IIxneTroData.ValviNix_Login(ValviNixAdmin) Then

                    MyValviNixMessageCom = New IxneTro.Components.ValviNixMessage
                    MyValviNixMessageCom.Message = "您输入的用户名和密码不正确或者您不是系统管理员。<br><li>请<a href=ValviNix_Login.aspx>重新输入</a>您的密码。<li><b>返回后请刷新登陆页面后重新输入正确的信息。</b>"
                    IHDLabMessages.Add(MyValviNixMessageCom)

                    MyValviNixMessage.MessageType = 0
                    MyValviNixMessage.ErrTemplate = ForumConfig.ValviNixSkin.Template & "ValviNixError.ascx"
                    MyValviNixMessage.DataSource = IHDLabMessages
                    MyValviNixMessage.Visible = True
                    Exit Function
                Else
                    Response.Redirect("ValviNix_Index.aspx")
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Builds a code the same way as Page_Load but keeps it under Session("GetCode") as an Integer,
    ''' then copies its digits into myChar before writing num2 with a BMP content type.
    ''' </summary>
    Private Function GetCode1() As String
        Randomize(Timer)

        Dim rnum As Integer = (8999 * Rnd() + 1000)
        Session("GetCode") = rnum

        Dim myChar(4) As Char
        Dim Code As String = rnum

        Dim k As Integer
        For k = 0 To 3
            ' Mid is 1-based, hence k + 1. For example, 4821 fills myChar(0..3) with
            ' '4','8','2','1' and leaves myChar(4) unset.
            myChar(k) = Mid(Code, k + 1, 1)
        Next

        Dim num2(3) As Byte
        Dim stream As IO.TextReader
        stream.Read(myChar, 0, 4)

        Response.ContentType = "image/BMP"
        Response.BinaryWrite(num2)
    End Function

End Class
