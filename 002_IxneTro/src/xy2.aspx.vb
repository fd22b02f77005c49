''' <summary>
''' Serves the edit-post page. It builds a ForumConfig and rejects the request with a single
''' parameter error when either the requested forum ID or the loaded forum's ID is not positive.
''' Otherwise it runs ChkLogin to collect every access problem for the current user and board. An
''' empty result reveals the post editor and puts the navigation in board mode with the forum ID;
''' any messages are bound to the message control instead, and the navigation shows the error label.
''' Navigation text, message templates, header, top bar and footer are filled after the branch on
''' every path.
''' </summary>
Public Class ValviNixEditPost
    Inherits System.Web.UI.Page

    Protected WithEvents MyValviNixTop As IxneTro.Controls.ValviNixTop
    Protected WithEvents MyValviNixNewPost As IxneTro.Controls.ValviNixNewPost

    Protected WithEvents MyValviNixHeader As IxneTro.Controls.ValviNixHeader
    Protected WithEvents MyValviNixMessage As IxneTro.Controls.ValviNixMessage
    Protected WithEvents MyValviNixForumNav As IxneTro.Controls.ValviNixForumNav
    Protected WithEvents MyValviNixFooter As IxneTro.Controls.ValviNixFooter

#Region " Web 窗体设计器生成的代码 "

    '以下占位符声明是 Web 窗体设计器所必需的。
    Private designerPlaceholderDeclaration As System.Object

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Web 窗体设计器要求该方法调用 
        InitializeComponent()
    End Sub

#End Region


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ValviNixForumConfig As IxneTro.ValviNixCheck.ForumConfig

        Dim BeginTime As Date
        Dim EndTime As System.TimeSpan
        BeginTime = Now()

        ' Both the message control and the editor start hidden, and each outcome of the branch
        ' below makes exactly one of them visible.
        MyValviNixMessage.Visible = False
        MyValviNixNewPost.Visible = False

        ' This edit-post label is also given to the header's State further down.
        ValviNixForumConfig = New IxneTro.ValviNixCheck.ForumConfig("编辑帖子")

        '检查板块编号
        MyValviNixForumNav.ForumConfig = ValviNixForumConfig

        ' A positive requested ID is not enough on its own, because the loaded forum object must
        ' also report a positive ID; if either check fails, the request is stopped before any
        ' permission check runs.
        If ValviNixForumConfig.ForumID <= 0 OrElse ValviNixForumConfig.ValviNixForum.ForumID <= 0 Then
            Dim ValviNixMessages As New IxneTro.Components.ValviNixMessages
            Dim ValviNixMessage As New IxneTro.Components.ValviNixMessage
            ValviNixMessage.Message = "请指定正确的参数。"
            ValviNixMessages.Add(ValviNixMessage)

            MyValviNixMessage.Visible = True
            MyValviNixMessage.DataSource = ValviNixMessages

            ' PageType 0 marks every error outcome; PageType 1 and the navigation's ForumID are
            ' set only when the editor is shown.
            MyValviNixForumNav.Stats = "错误消息"
            MyValviNixForumNav.PageType = 0

            ValviNixMessage = Nothing
            ValviNixMessages = Nothing

        Else
            Dim ValviNixMessage As IxneTro.Components.ValviNixMessages
            ' ChkLogin returns every failure at once rather than stopping at the first, so the
            ' user may see several messages together.
            ValviNixMessage = ChkLogin(ValviNixForumConfig)
            If ValviNixMessage.Count <> 0 Then
                MyValviNixMessage.Visible = True
                MyValviNixMessage.DataSource = ValviNixMessage
                MyValviNixForumNav.Stats = "错误消息"
                MyValviNixForumNav.PageType = 0
            Else
                MyValviNixForumNav.PageType = 1
                MyValviNixForumNav.ForumID = ValviNixForumConfig.ForumID
                MyValviNixForumNav.Stats = "编辑帖子"
                MyValviNixNewPost.Visible = True
                MyValviNixNewPost.ForumConfig = ValviNixForumConfig
            End If
            ValviNixMessage = Nothing

        End If

        ' These lines run after the branch, so the site name, nav image and message templates are
        ' set whether or not an error was shown.
        MyValviNixForumNav.WebSiteName = ValviNixForumConfig.CIxneTro.Default_Info(0)
        MyValviNixForumNav.NavPic = ValviNixForumConfig.ValviNixSkin.NomalPath & "ValviNixNav.Gif"

        MyValviNixMessage.ErrTemplate = ValviNixForumConfig.ValviNixSkin.Template & "ValviNixError.ascx"
        MyValviNixMessage.SucTemplate = ValviNixForumConfig.ValviNixSkin.Template & "ValviNixSuccess.ascx"
        MyValviNixMessage.ErrControls = "ValviNixError"
        MyValviNixMessage.SucControls = "ValviNixSuccess"

        MyValviNixHeader.ForumConfig = ValviNixForumConfig
        MyValviNixHeader.State = "编辑帖子"

        MyValviNixTop.ForumConfig = ValviNixForumConfig

        MyValviNixFooter.Visible = True
        MyValviNixFooter.CopyRight = ValviNixForumConfig.CIxneTro.Default_Copyright
        If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(16)) = 1 Then MyValviNixFooter.ShowTime = True
        ' Now.Subtract yields a TimeSpan, and its TotalMilliseconds is assigned without the
        ' five-decimal formatting used with Timer on the other pages.
        EndTime = Now.Subtract(BeginTime)
        MyValviNixFooter.TotalTime = EndTime.TotalMilliseconds
        MyValviNixFooter.SQLQuery = ValviNixForumConfig.IIxneTroData.SQLQuery


    End Sub
    ''' <summary>
    ''' Checks the current user against the user-group setting and the board's flags, adding one
    ''' message per failed rule without ever returning early; an empty collection means editing may
    ''' proceed. Board checks run only for a positive ForumID, which Page_Load has already ensured
    ''' before calling.
    ''' </summary>
    Private Function ChkLogin(ByVal ValviNixForumConfig As IxneTro.ValviNixCheck.ForumConfig) As IxneTro.Components.ValviNixMessages
        Dim ValviNixMessages As IxneTro.Components.ValviNixMessages
        Dim ValviNixMessage As IxneTro.Components.ValviNixMessage

        ' The group setting is split on commas into strings that are compared with numbers through
        ' implicit conversion, so a non-numeric entry throws. Index 40 is read when board flag 4
        ' is 1, so in that case the setting needs at least 41 entries.
        Dim ForumConfig() As String = Split(ValviNixForumConfig.ValviNixUser.UserGroupSetting, ",")
        ValviNixMessages = New IxneTro.Components.ValviNixMessages


        ' An anonymous user gets this message and can collect more below, such as the
        ' verified-board and login-required ones, since every check runs.
        If ValviNixForumConfig.ValviNixUser.UserID <= 0 Then
            ValviNixMessage = New IxneTro.Components.ValviNixMessage
            ValviNixMessage.Message = "你没有在本论坛编辑帖子的权限，请<a href=ValviNixLogin.aspx>登陆</a>或者和管理员联系。"
            ValviNixMessages.Add(ValviNixMessage)
        End If

        ' When group entry 0 equals 0, browsing is refused whether or not the user is logged in.
        If ForumConfig(0) = 0 Then
            ValviNixMessage = New IxneTro.Components.ValviNixMessage
            ValviNixMessage.Message = "你没有在本论坛浏览的权限，请<a href=ValviNixLogin.aspx>登陆</a>或者和管理员联系。"
            ValviNixMessages.Add(ValviNixMessage)
        End If

        If ValviNixForumConfig.ForumID > 0 Then

            ' Board flag 1 set to 1 means a verified board. Anonymous users are refused.
            ' Others pass only as Master, IsForumMaster or SuperForumMaster, or when
            ' ValviNixChkForumUser accepts them for this board.
            If ValviNixForumConfig.ValviNixForum(1) = 1 Then
                If ValviNixForumConfig.ValviNixUser.UserID <= 0 Then
                    ValviNixMessage = New IxneTro.Components.ValviNixMessage
                    ValviNixMessage.Message = "本论坛为认证论坛，请<a href=ValviNixLogin.aspx>登陆</a>并确认您的用户名已经得到管理员的认证后进入。"
                    ValviNixMessages.Add(ValviNixMessage)
                ElseIf Not (ValviNixForumConfig.ValviNixUser.Master Or ValviNixForumConfig.ValviNixUser.IsForumMaster Or ValviNixForumConfig.ValviNixUser.SuperForumMaster) Then
                    If Not ValviNixForumConfig.IIxneTroData.ValviNixChkForumUser(ValviNixForumConfig.ValviNixUser.UserID, ValviNixForumConfig.ForumID) Then
                        ValviNixMessage = New IxneTro.Components.ValviNixMessage
                        ValviNixMessage.Message = "本论坛为认证论坛，请<a href=ValviNixLogin.aspx>登陆</a>并确认您的用户名已经得到管理员的认证后进入。"
                        ValviNixMessages.Add(ValviNixMessage)
                    End If
                End If
            End If

            ' Board flag 2 set to 1 limits the board to VIP users, with the three master roles
            ' exempt; unlike flag 1, there is no separate message for anonymous users.
            If ValviNixForumConfig.ValviNixForum(2) = 1 Then
                If Not (ValviNixForumConfig.ValviNixUser.Master Or ValviNixForumConfig.ValviNixUser.IsForumMaster Or ValviNixForumConfig.ValviNixUser.SuperForumMaster) Then
                    If Not ValviNixForumConfig.ValviNixUser.UserIsVIP Then
                        ValviNixMessage = New IxneTro.Components.ValviNixMessage
                        ValviNixMessage.Message = "本论坛为VIP论坛，请<a href=ValviNixLogin.aspx>登陆</a>并确认您的用户名已经得到管理员的认证后进入。"
                        ValviNixMessages.Add(ValviNixMessage)
                    End If
                End If
            End If

            ' Flag 3 above zero requires a login. After that, value 1 rejects users whose UserSex
            ' is above 0, and any other positive value rejects UserSex 0; for example, flag 3 = 2
            ' with UserSex = 0 adds the second message.
            If ValviNixForumConfig.ValviNixForum(3) > 0 Then
                If ValviNixForumConfig.ValviNixUser.UserID <= 0 Then
                    ValviNixMessage = New IxneTro.Components.ValviNixMessage
                    ValviNixMessage.Message = "本论坛不允许未登陆用户浏览，请<a href=ValviNixLogin.aspx>登陆</a>后进入。"
                    ValviNixMessages.Add(ValviNixMessage)
                Else
                    If ValviNixForumConfig.ValviNixForum(3) = 1 Then
                        If ValviNixForumConfig.ValviNixUser.UserSex > 0 Then
                            ValviNixMessage = New IxneTro.Components.ValviNixMessage
                            ValviNixMessage.Message = "你是女生，本论坛只允许男生访问。"
                            ValviNixMessages.Add(ValviNixMessage)
                        End If
                    Else
                        If ValviNixForumConfig.ValviNixUser.UserSex = 0 Then
                            ValviNixMessage = New IxneTro.Components.ValviNixMessage
                            ValviNixMessage.Message = "你是男生，本论坛只允许女生访问。"
                            ValviNixMessages.Add(ValviNixMessage)
                        End If
                    End If
                End If
            End If

            ' For a hidden board, group entry 40 must equal 1, and no master role is exempt from
            ' this rule.
            If ValviNixForumConfig.ValviNixForum(4) = 1 Then
                If ForumConfig(40) <> 1 Then
                    ValviNixMessage = New IxneTro.Components.ValviNixMessage
                    ValviNixMessage.Message = "你没有访问隐含论坛的权限，请联系管理员。"
                    ValviNixMessages.Add(ValviNixMessage)
                End If
            End If

            ' Flags 5 and 6 both admit only the three master roles, each adding its own message
            ' for everyone else.
            If ValviNixForumConfig.ValviNixForum(5) = 1 Then
                If Not (ValviNixForumConfig.ValviNixUser.Master Or ValviNixForumConfig.ValviNixUser.IsForumMaster Or ValviNixForumConfig.ValviNixUser.SuperForumMaster) Then
                    ValviNixMessage = New IxneTro.Components.ValviNixMessage
                    ValviNixMessage.Message = "本版面为版主会议室，你不是版主以上级别，请不要登陆本版面。"
                    ValviNixMessages.Add(ValviNixMessage)
                End If
            End If

            If ValviNixForumConfig.ValviNixForum(6) = 1 Then
                If Not (ValviNixForumConfig.ValviNixUser.Master Or ValviNixForumConfig.ValviNixUser.IsForumMaster Or ValviNixForumConfig.ValviNixUser.SuperForumMaster) Then
                    ValviNixMessage = New IxneTro.Components.ValviNixMessage
                    ValviNixMessage.Message = "本版面已锁定，不允许访问。"
                    ValviNixMessages.Add(ValviNixMessage)
                End If
            End If
        End If

        ' The collection is returned even when empty, and the caller tests its Count.
        ChkLogin = ValviNixMessages
    End Function
End Class
