' Shows the reply form for a board only when the request names a real board and the current user
' passes every permission check. Page_Load builds one ForumConfig labelled "回复帖子", rejects a bad
' or unknown board ID, and otherwise calls ChkLogin, which gathers every failed rule into a
' message list instead of stopping at the first. An empty list reveals the new-post control with
' the config; a non-empty one is shown through the message control. Nav, header, top bar,
' templates and footer are set after the branch, so they apply on every path.
Imports System.Security.Cryptography
Public Class ValviNixReply
    Inherits System.Web.UI.Page

    Protected WithEvents MyValviNixTop As Controls.ValviNixTop
    Protected WithEvents MyValviNixNewPost As Controls.ValviNixNewPost
    Protected WithEvents MyValviNixHeader As Controls.ValviNixHeader
    Protected WithEvents MyValviNixMessage As Controls.ValviNixMessage
    Protected WithEvents MyValviNixForumNav As Controls.ValviNixForumNav
    Protected WithEvents MyValviNixFooter As Controls.ValviNixFooter


#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    '注意: 以下占位符声明是 Web 窗体设计器所必需的。
    '不要删除或移动它。
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Web 窗体设计器要求该方法调用

        '不要使用代码编辑器修改它。
        InitializeComponent()
    End Sub

#End Region
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置用户代码以初始化页面
        Dim TempNow As Date = Now
        ' The message and new-post controls both start hidden; each path below turns on exactly
        ' one of them.
        MyValviNixMessage.Visible = False
        '初始化控件
        MyValviNixNewPost.Visible = False
        Dim ValviNixForumConfig As New ValviNixCheck.ForumConfig("回复帖子")
        MyValviNixForumNav.ForumConfig = ValviNixForumConfig
        ' A board ID of zero or less, or one naming no board, ends here with a parameter error.
        If ValviNixForumConfig.ForumID <= 0 OrElse ValviNixForumConfig.ValviNixForum.ForumID <= 0 Then
            Dim MyErrorMessages As New Components.ValviNixMessages
            Dim MyErrorMessage1 As New Components.ValviNixMessage
            MyErrorMessage1.Message = "请指定正确的参数。"
            MyErrorMessages.Add(MyErrorMessage1)
            MyValviNixMessage.Visible = True
            MyValviNixMessage.DataSource = MyErrorMessages

            MyValviNixForumNav.Stats = "错误消息"               '页面标识
            MyValviNixForumNav.PageType = 0               '页面类型：0：其他，1：论坛，2：主题。

            MyErrorMessage1 = Nothing
            MyErrorMessages = Nothing
        Else
            ' A Count of zero means ChkLogin found no failed rule; a single failure is enough to
            ' block the form, and every message found is listed.
            Dim MyMessageList As Components.ValviNixMessages = ChkLogin(ValviNixForumConfig)
            If MyMessageList.Count <> 0 Then
                MyValviNixMessage.Visible = True
                MyValviNixMessage.DataSource = MyMessageList

                MyValviNixForumNav.Stats = "错误消息"               '页面标识
                MyValviNixForumNav.PageType = 0               '页面类型：0：其他，1：论坛，2：主题。
            Else
                ' Only the success path gives the nav a board ID and PageType 1.
                MyValviNixForumNav.PageType = 1
                MyValviNixForumNav.ForumID = ValviNixForumConfig.ForumID
                MyValviNixForumNav.Stats = "回复帖子"
                MyValviNixNewPost.Visible = True

                MyValviNixNewPost.ForumConfig = ValviNixForumConfig
            End If
            MyMessageList = Nothing
        End If
        MyValviNixForumNav.WebSiteName = ValviNixForumConfig.CIxneTro.Default_Info(0)      '论坛名称

        MyValviNixForumNav.NavPic = ValviNixForumConfig.ValviNixSkin.NomalPath & "ValviNixNav.Gif"
        MyValviNixMessage.ErrTemplate = ValviNixForumConfig.ValviNixSkin.Template & "ValviNixError.ascx"
        MyValviNixMessage.SucTemplate = ValviNixForumConfig.ValviNixSkin.Template & "ValviNixSuccess.ascx"
        MyValviNixMessage.ErrControls = "ValviNixError"
        MyValviNixMessage.SucControls = "ValviNixSuccess"
        MyValviNixHeader.ForumConfig = ValviNixForumConfig
        MyValviNixHeader.State = "回复帖子"
        MyValviNixTop.ForumConfig = ValviNixForumConfig

        MyValviNixFooter.Visible = True
        MyValviNixFooter.CopyRight = ValviNixForumConfig.CIxneTro.Default_Copyright
        ' Timing is shown only when setting 16 converts to the integer 1; a value CType cannot
        ' convert throws.
        If CType(ValviNixForumConfig.CIxneTro.Default_Setting(16), Integer) = 1 Then
            MyValviNixFooter.ShowTime = True
        End If
        ' Milliseconds elapsed since TempNow was taken at the start of this handler.
        MyValviNixFooter.TotalTime = (Now.Subtract(TempNow)).TotalMilliseconds
        MyValviNixFooter.SQLQuery = ValviNixForumConfig.IIxneTroData.SQLQuery
    End Sub

    ''' <summary>
    ''' Runs each permission rule in turn and adds a message for every one that fails, so several
    ''' can pile up: an anonymous user (UserID 0) on a certified board gets at least the
    ''' reply-permission message and the certified-board message. The caller treats an empty result
    ''' as permission granted.
    ''' </summary>
    Private Function ChkLogin(ByVal ValviNixForumConfig As ValviNixCheck.ForumConfig) As Components.ValviNixMessages
        Dim Temphz() As String
        ' UserGroupSetting is read as comma-separated numeric fields; fields 0, 4 and 40 are used
        ' below. Each is parsed with Byte.Parse, which throws on text that is not a number from 0
        ' to 255, and field 40 needs at least 41 fields whenever a hidden board is checked.
        Temphz = Split(ValviNixForumConfig.ValviNixUser.UserGroupSetting, ",")
        Dim MyErrorMessages As New Components.ValviNixMessages

        ' A UserID of zero or less counts as not logged in.
        If ValviNixForumConfig.ValviNixUser.UserID <= 0 Then
            Dim MyErrorMessage1 As New Components.ValviNixMessage
            MyErrorMessage1.Message = "你没有在本论坛发布回复帖子的权限，请<a href=ValviNixLogin.aspx>登陆</a>或者和管理员联系。"
            MyErrorMessages.Add(MyErrorMessage1)
        End If
        ' Group field 0 equal to 0 means the group may not browse; this applies whatever the
        ' board.
        If Byte.Parse(Temphz(0)) = 0 Then
            Dim MyErrorMessage0 As New Components.ValviNixMessage
            MyErrorMessage0.Message = "你没有在本论坛浏览的权限，请<a href=ValviNixLogin.aspx>登陆</a>或者和管理员联系。"
            MyErrorMessages.Add(MyErrorMessage0)
        End If
        ' Page_Load only calls this with a positive ForumID, so from there the board rules below
        ' always run. Board flags are read by index from ValviNixForum and parsed as bytes.
        If ValviNixForumConfig.ForumID > 0 Then
            ' Board flag 1 marks a certified board. Users who are not Master, IsForumMaster or
            ' SuperForumMaster must pass ValviNixChkForumUser for this user and board.
            If Byte.Parse(ValviNixForumConfig.ValviNixForum(1)) = 1 Then
                If ValviNixForumConfig.ValviNixUser.UserID <= 0 Then
                    Dim MyErrorMessage1 As New Components.ValviNixMessage
                    MyErrorMessage1.Message = "本论坛为认证论坛，请<a href=ValviNixLogin.aspx>登陆</a>并确认您的用户名已经得到管理员的认证后进入。"
                    MyErrorMessages.Add(MyErrorMessage1)
                Else
                    ' Any one of the three staff flags exempts the user; Or evaluates all three.
                    If Not (ValviNixForumConfig.ValviNixUser.Master Or ValviNixForumConfig.ValviNixUser.IsForumMaster Or ValviNixForumConfig.ValviNixUser.SuperForumMaster) Then
                        If Not ValviNixForumConfig.IIxneTroData.ValviNixChkForumUser(ValviNixForumConfig.ValviNixUser.UserID, ValviNixForumConfig.ForumID) Then
                            Dim MyErrorMessage1 As New Components.ValviNixMessage
                            MyErrorMessage1.Message = "本论坛为认证论坛，请<a href=ValviNixLogin.aspx>登陆</a>并确认您的用户名已经得到管理员的认证后进入。"
                            MyErrorMessages.Add(MyErrorMessage1)
                        End If
                    End If
                End If
            End If
            ' Flag 2 marks a VIP board: staff pass, everyone else needs UserIsVIP, logged in or
            ' not.
            If Byte.Parse(ValviNixForumConfig.ValviNixForum(2)) = 1 Then
                If Not (ValviNixForumConfig.ValviNixUser.Master Or ValviNixForumConfig.ValviNixUser.IsForumMaster Or ValviNixForumConfig.ValviNixUser.SuperForumMaster) Then
                    If Not ValviNixForumConfig.ValviNixUser.UserIsVIP Then
                        Dim MyErrorMessage1 As New Components.ValviNixMessage
                        MyErrorMessage1.Message = "本论坛为VIP论坛，请<a href=ValviNixLogin.aspx>登陆</a>并确认您的用户名已经得到管理员的认证后进入。"
                        MyErrorMessages.Add(MyErrorMessage1)
                    End If
                End If
            End If
            ' Flag 3 limits by login and sex: 0 allows all, any positive value requires login, 1
            ' rejects users with UserSex above 0, and any other positive value rejects UserSex 0.
            ' For flag 2 and UserSex 0 the inner else branch adds the message.
            If Byte.Parse(ValviNixForumConfig.ValviNixForum(3)) > 0 Then
                If ValviNixForumConfig.ValviNixUser.UserID <= 0 Then
                    Dim MyErrorMessage1 As New Components.ValviNixMessage
                    MyErrorMessage1.Message = "本论坛不允许未登陆用户浏览，请<a href=ValviNixLogin.aspx>登陆</a>后进入。"
                    MyErrorMessages.Add(MyErrorMessage1)
                Else
                    If Byte.Parse(ValviNixForumConfig.ValviNixForum(3)) = 1 Then
                        If ValviNixForumConfig.ValviNixUser.UserSex > 0 Then
                            Dim MyErrorMessage1 As New Components.ValviNixMessage
                            MyErrorMessage1.Message = "你是女生，本论坛只允许男生访问。"
                            MyErrorMessages.Add(MyErrorMessage1)
                        End If
                    Else
                        If ValviNixForumConfig.ValviNixUser.UserSex = 0 Then
                            Dim MyErrorMessage1 As New Components.ValviNixMessage
                            MyErrorMessage1.Message = "你是男生，本论坛只允许女生访问。"
                            MyErrorMessages.Add(MyErrorMessage1)
                        End If
                    End If
                End If
            End If
            ' Flag 4 marks a hidden board; only group field 40 equal to 1 allows it, and staff get
            ' no exemption here.
            If Byte.Parse(ValviNixForumConfig.ValviNixForum(4)) = 1 Then
                If Byte.Parse(Temphz(40)) <> 1 Then
                    Dim MyErrorMessage1 As New Components.ValviNixMessage
                    MyErrorMessage1.Message = "你没有访问隐含论坛的权限，请联系管理员。"
                    MyErrorMessages.Add(MyErrorMessage1)
                End If
            End If
            ' Flag 5 marks a moderators' room open to staff only.
            If Byte.Parse(ValviNixForumConfig.ValviNixForum(5)) = 1 Then
                If Not (ValviNixForumConfig.ValviNixUser.Master Or ValviNixForumConfig.ValviNixUser.IsForumMaster Or ValviNixForumConfig.ValviNixUser.SuperForumMaster) Then
                    Dim MyErrorMessage1 As New Components.ValviNixMessage
                    MyErrorMessage1.Message = "本版面为版主会议室，你不是版主以上级别，请不要登陆本版面。"
                    MyErrorMessages.Add(MyErrorMessage1)
                End If
            End If
            ' Flag 6 locks the board for everyone but staff.
            If Byte.Parse(ValviNixForumConfig.ValviNixForum(6)) = 1 Then
                If Not (ValviNixForumConfig.ValviNixUser.Master Or ValviNixForumConfig.ValviNixUser.IsForumMaster Or ValviNixForumConfig.ValviNixUser.SuperForumMaster) Then
                    Dim MyErrorMessage1 As New Components.ValviNixMessage
                    MyErrorMessage1.Message = "本版面已锁定，不允许访问。"
                    MyErrorMessages.Add(MyErrorMessage1)
                End If
            End If
            ' Group field 4 must be 1 for non-staff users; it is checked only inside the board
            ' block.
            If Byte.Parse(Temphz(4)) <> 1 Then
                If Not (ValviNixForumConfig.ValviNixUser.Master Or ValviNixForumConfig.ValviNixUser.IsForumMaster Or ValviNixForumConfig.ValviNixUser.SuperForumMaster) Then
                    Dim MyErrorMessage1 As New Components.ValviNixMessage
                    MyErrorMessage1.Message = "你在本版面没有发布新主题的权限，请<a href=ValviNixLogin.aspx>登陆</a>或者联系管理员。"
                    MyErrorMessages.Add(MyErrorMessage1)
                End If
            End If
        End If
        ' The list is always the new instance made above, possibly empty, never Nothing.
        Return MyErrorMessages
    End Function
End Class
