' Shows one forum's sub-forum groups, its topic list, or an error. Page_Load builds a ForumConfig
' for the request and then checks, in turn, that a forum ID was given, that the forum exists, and
' that ChkLogin returns no denial messages. The first failing check fills the message control and
' puts the navigation into error mode. When access is allowed, the forum's child count and its
' field 0 decide which lists appear, and both may appear. Skin templates, header, top bar and
' footer timing are set after the branches, so every path gets them.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports IxneTro.Components
Imports IxneTro.ValviNixCheck
Imports IxneTro.Common
Public Class ValviNixTopicList
    Inherits System.Web.UI.Page
    Protected WithEvents MyValviNixForumNav As Controls.ValviNixForumNav
    Protected WithEvents MyValviNixTopicList As Controls.ValviNixTopicList
    Protected WithEvents MyValviNixFooter As Controls.ValviNixFooter
    Protected WithEvents MyValviNixTop As Controls.ValviNixTop
    Protected WithEvents MyForumGroupsList As Controls.ValviNixForumGroups
    Protected WithEvents MyValviNixHeader As Controls.ValviNixHeader
    Protected WithEvents MyValviNixMessage As Controls.ValviNixMessage
    Protected WithEvents MyValviNixControls As Controls.ValviNixControls

#Region " Web 窗体设计器生成的代码 "
    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Web 窗体设计器要求该调用。
        InitializeComponent()
    End Sub

#End Region
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Every optional control starts hidden, and each branch below turns on only what it fills.
        ' A path that fills nothing therefore shows none of them.
        MyForumGroupsList.Visible = False
        MyValviNixTopicList.Visible = False
        MyValviNixControls.Visible = False
        MyValviNixMessage.Visible = False
        Dim StartTime As Double
        Dim EndTime As Double
        StartTime = Timer
        Dim ValviNixForumConfig As ValviNixCheck.ForumConfig = New ValviNixCheck.ForumConfig("帖子列表")
        MyValviNixForumNav.WebSiteName = ValviNixForumConfig.CIxneTro.Default_Info(0)
        MyValviNixForumNav.ForumConfig = ValviNixForumConfig
        ' A ForumID of zero or less means the request named no usable forum. ValviNixForum.ForumID
        ' being 0 below means an ID was given but, per its message, no forum was found for it.
        If ValviNixForumConfig.ForumID <= 0 Then
            Dim Messages As IxneTro.Components.ValviNixMessages = New IxneTro.Components.ValviNixMessages
            Dim Message As New IxneTro.Components.ValviNixMessage
            Message.Message = "请指定正确的参数。"
            Messages.Add(Message)
            MyValviNixMessage.Visible = True
            MyValviNixMessage.DataSource = Messages
            MyValviNixForumNav.Stats = "错误消息"
            ' PageType 0 is set on every error path; PageType 1 is set only when the topic list is
            ' shown.
            MyValviNixForumNav.PageType = 0
            Message = Nothing
            Messages = Nothing
        Else
            If ValviNixForumConfig.ValviNixForum.ForumID = 0 Then
                Dim Messages As IxneTro.Components.ValviNixMessages = New IxneTro.Components.ValviNixMessages
                Dim Message As New IxneTro.Components.ValviNixMessage
                Message.Message = "没有找到这个版面，请指定正确的参数。"
                Messages.Add(Message)
                MyValviNixMessage.Visible = True
                MyValviNixMessage.DataSource = Messages
                MyValviNixForumNav.Stats = "错误消息"
                MyValviNixForumNav.PageType = 0
                Message = Nothing
                Messages = Nothing
            Else
                ' ChkLogin collects every failed rule, so several denial messages can show at
                ' once. Any nonzero count blocks both lists.
                Dim Messages As IxneTro.Components.ValviNixMessages = ChkLogin(ValviNixForumConfig)
                If Messages.Count <> 0 Then
                    MyValviNixMessage.Visible = True
                    MyValviNixMessage.DataSource = Messages
                    MyValviNixForumNav.Stats = "错误消息"
                    MyValviNixForumNav.PageType = 0
                Else
                    MyValviNixForumNav.Stats = "帖子列表"
                    '版面列表
                    If ValviNixForumConfig.ValviNixForum.ForumChild > 0 Then
                        Dim ForumGroupList As IxneTro.Components.ValviNixForumGroups
                        MyForumGroupsList.Visible = True
                        MyForumGroupsList.Template = ValviNixForumConfig.ValviNixSkin.Template & "ValviNixForumGroups.ascx"
                        ForumGroupList = ValviNixForumConfig.IIxneTroData.GetAllForum(ValviNixForumConfig.ValviNixSkin.NomalPath)
                        ' This ID comes straight from the query string, not from
                        ' ForumConfig.ForumID.
                        MyForumGroupsList.ForumID = CInt(Request.QueryString("ForumID"))
                        MyForumGroupsList.DataSource = ForumGroupList
                    End If
                    '分论坛列表
                    If CByte(ValviNixForumConfig.ValviNixForum(0)) = 0 Then
                        MyValviNixTopicList.Visible = True
                        Dim TopicList As IxneTro.Components.ValviNixTopicGroups
                        Dim PageID As Integer
                        Dim TopicMode As Byte
                        ' A posted Page value wins over the query string, and each source falls
                        ' back to 1 when it is not an integer. For example, Form Page=abc with
                        ' ?Page=5 gives 1, while an empty Form Page with ?Page=5 gives 5.
                        If Request.Form("Page") = "" Then
                            If Request.QueryString("Page") = "" Then
                                PageID = 1
                            Else
                                If ValviNixForumConfig.ValviNixIsInteger(Request.QueryString("Page")) = False Then
                                    PageID = 1
                                Else
                                    PageID = CInt(Request.QueryString("Page"))
                                End If
                            End If
                        Else
                            If ValviNixForumConfig.ValviNixIsInteger(Request.Form("Page")) = False Then
                                PageID = 1
                            Else
                                PageID = CInt(Request.Form("Page"))
                            End If
                        End If
                        ' TopicMode defaults to 0. An integer outside 0–255 also gives 0.
                        If Request.QueryString("TopicMode") <> "" Then
                            If ValviNixForumConfig.ValviNixIsInteger(Request.QueryString("TopicMode")) = True Then
                                Byte.TryParse(Request.QueryString("TopicMode"), TopicMode)
                            Else
                                TopicMode = 0
                            End If
                        Else
                            TopicMode = 0
                        End If
                        MyValviNixTopicList.ForumConfig = ValviNixForumConfig
                        Dim TopTopicList As String
                        ' Site-wide top topics come first, then this forum's area list, joined by
                        ' a comma only when both are non-empty. For example, "12,15" and "30" give
                        ' "12,15,30", and two empty lists give an empty string.
                        If ValviNixForumConfig.CIxneTro.TopTopicList <> "" Then
                            If ValviNixForumConfig.ValviNixForum.AreaTopList <> "" Then
                                TopTopicList = ValviNixForumConfig.CIxneTro.TopTopicList & "," & ValviNixForumConfig.ValviNixForum.AreaTopList
                            Else
                                TopTopicList = ValviNixForumConfig.CIxneTro.TopTopicList
                            End If
                        Else
                            TopTopicList = ValviNixForumConfig.ValviNixForum.AreaTopList
                        End If
                        ' Forum fields 10 and 26, the skin's state-picture path, TopicMode and the
                        ' combined top list all go to the data layer as read; this page does no
                        ' further checking on them.
                        TopicList = ValviNixForumConfig.IIxneTroData.ValviNixTopicList(ValviNixForumConfig.ForumID, PageID, CInt(ValviNixForumConfig.ValviNixForum(10)), ValviNixForumConfig.ValviNixSkin.StatePicPath, CInt(ValviNixForumConfig.ValviNixForum(26)), TopicMode, TopTopicList)
                        MyValviNixTopicList.DataSource = TopicList
                        MyValviNixTopicList.CurrentPage = PageID
                        TopicList = Nothing
                        MyValviNixForumNav.ForumID = ValviNixForumConfig.ForumID
                        MyValviNixForumNav.PageType = 1
                        MyValviNixControls.Visible = True
                        MyValviNixControls.ForumConfig = ValviNixForumConfig
                    End If
                End If
            End If
        End If
        MyValviNixForumNav.NavPic = ValviNixForumConfig.ValviNixSkin.NomalPath & "ValviNixNav.Gif"
        MyValviNixMessage.ErrTemplate = ValviNixForumConfig.ValviNixSkin.Template & "ValviNixError.ascx"
        MyValviNixMessage.SucTemplate = ValviNixForumConfig.ValviNixSkin.Template & "ValviNixSuccess.ascx"
        MyValviNixMessage.ErrControls = "ValviNixError"
        MyValviNixMessage.SucControls = "ValviNixSuccess"
        MyValviNixHeader.ForumConfig = ValviNixForumConfig
        MyValviNixHeader.State = "帖子列表"
        MyValviNixTop.ForumConfig = ValviNixForumConfig
        MyValviNixFooter.Visible = True
        MyValviNixFooter.CopyRight = ValviNixForumConfig.CIxneTro.Default_Copyright
        If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(16)) = 1 Then
            MyValviNixFooter.ShowTime = True
        End If
        EndTime = Timer
        MyValviNixFooter.TotalTime = FormatNumber(((EndTime - StartTime) * 1000), 5)
        MyValviNixFooter.SQLQuery = ValviNixForumConfig.IIxneTroData.SQLQuery
    End Sub
    ''' <summary>
    ''' Runs every access rule for the current user and forum and returns one message per failed
    ''' rule; an empty collection means access is allowed. The rules do not stop at the first
    ''' failure. For example, a guest in a forum with fields 1 and 3 both set gets two messages.
    ''' </summary>
    Private Function ChkLogin(ByVal ValviNixForumConfig As ValviNixCheck.ForumConfig) As IxneTro.Components.ValviNixMessages
        ' UserGroupSetting is a comma-separated list read by position. Field 0 is checked for
        ' every forum, and field 40 only for forums whose field 4 is 1, so in that case the string
        ' needs at least 41 fields.
        Dim UserGroupSet() As String = Split(ValviNixForumConfig.ValviNixUser.UserGroupSetting, ",")
        Dim Message As IxneTro.Components.ValviNixMessage
        Dim Messages As IxneTro.Components.ValviNixMessages = New IxneTro.Components.ValviNixMessages
        ' Group field 0 equal to 0 denies browsing the whole board, whatever the forum's own rules
        ' are.
        If CByte(UserGroupSet(0)) = 0 Then
            Message = New IxneTro.Components.ValviNixMessage
            Message.Message = "你没有在本论坛浏览的权限，请<a href=ValviNixLogin.aspx>登陆</a>或者和管理员联系。"
            Messages.Add(Message)
        End If
        ' Page_Load calls this only after checking ForumID > 0, so this test always passes on that
        ' path.
        If ValviNixForumConfig.ForumID > 0 Then
            '权限验证
            If CByte(ValviNixForumConfig.ValviNixForum(1)) = 1 Then
                If ValviNixForumConfig.ValviNixUser.UserID <= 0 Then
                    Message = New IxneTro.Components.ValviNixMessage
                    Message.Message = "本论坛为认证论坛，请<a href=ValviNixLogin.aspx>登陆</a>并确认您的用户名已经得到管理员的认证后进入。"
                    Messages.Add(Message)
                Else
                    If ValviNixForumConfig.ValviNixUser.Master = False And ValviNixForumConfig.ValviNixUser.IsForumMaster = False And ValviNixForumConfig.ValviNixUser.SuperForumMaster = False Then
                        If ValviNixForumConfig.IIxneTroData.ValviNixChkForumUser(ValviNixForumConfig.ValviNixUser.UserID, ValviNixForumConfig.ForumID) = False Then
                            Message = New IxneTro.Components.ValviNixMessage
                            Message.Message = "本论坛为认证论坛，请<a href=ValviNixLogin.aspx>登陆</a>并确认您的用户名已经得到管理员的认证后进入。"
                            Messages.Add(Message)
                        End If
                    End If
                End If
            End If
            ' Forum field 2 equal to 1 admits only VIP users, with the same three staff flags
            ' exempt.
            If CByte(ValviNixForumConfig.ValviNixForum(2)) = 1 Then
                If ValviNixForumConfig.ValviNixUser.Master = False And ValviNixForumConfig.ValviNixUser.IsForumMaster = False And ValviNixForumConfig.ValviNixUser.SuperForumMaster = False Then
                    If ValviNixForumConfig.ValviNixUser.UserIsVIP = False Then
                        Message = New IxneTro.Components.ValviNixMessage
                        Message.Message = "本论坛为VIP论坛，请<a href=ValviNixLogin.aspx>登陆</a>并确认您的用户名已经得到管理员的认证后进入。"
                        Messages.Add(Message)
                    End If
                End If
            End If
            ' Forum field 3 above 0 first refuses guests. For signed-in users, the value 1 admits
            ' only UserSex 0, and any other positive value admits only non-zero UserSex. For
            ' example, field 3 = 2 with UserSex 1 passes, while field 3 = 1 with UserSex 1 fails.
            If CByte(ValviNixForumConfig.ValviNixForum(3)) > 0 Then
                If ValviNixForumConfig.ValviNixUser.UserID <= 0 Then
                    Message = New IxneTro.Components.ValviNixMessage
                    Message.Message = "本论坛不允许未登陆用户浏览，请<a href=ValviNixLogin.aspx>登陆</a>后进入。"
                    Messages.Add(Message)
                Else
                    If CByte(ValviNixForumConfig.ValviNixForum(3)) = 1 Then
                        If ValviNixForumConfig.ValviNixUser.UserSex > 0 Then
                            Message = New IxneTro.Components.ValviNixMessage
                            Message.Message = "你是女生，本论坛只允许男生访问。"
                            Messages.Add(Message)
                        End If
                    Else
                        If ValviNixForumConfig.ValviNixUser.UserSex = 0 Then
                            Message = New IxneTro.Components.ValviNixMessage
                            Message.Message = "你是男生，本论坛只允许女生访问。"
                            Messages.Add(Message)
                        End If
                    End If
                End If
            End If
            ' A forum with field 4 equal to 1 needs group field 40 equal to 1, and the staff flags
            ' give no exemption here.
            If CByte(ValviNixForumConfig.ValviNixForum(4)) = 1 Then
                If CByte(UserGroupSet(40)) <> 1 Then
                    Message = New IxneTro.Components.ValviNixMessage
                    Message.Message = "你没有访问隐含论坛的权限，请联系管理员。"
                    Messages.Add(Message)
                End If
            End If
            ' Fields 5 and 6 each admit only staff, so both can add a message for the same user.
            If CByte(ValviNixForumConfig.ValviNixForum(5)) = 1 Then
                If ValviNixForumConfig.ValviNixUser.Master = False And ValviNixForumConfig.ValviNixUser.IsForumMaster = False And ValviNixForumConfig.ValviNixUser.SuperForumMaster = False Then
                    Message = New IxneTro.Components.ValviNixMessage
                    Message.Message = "本版面为版主会议室，你不是版主以上级别，请不要登陆本版面。"
                    Messages.Add(Message)
                End If
            End If
            If CByte(ValviNixForumConfig.ValviNixForum(6)) = 1 Then
                If ValviNixForumConfig.ValviNixUser.Master = False And ValviNixForumConfig.ValviNixUser.IsForumMaster = False And ValviNixForumConfig.ValviNixUser.SuperForumMaster = False Then
                    Message = New IxneTro.Components.ValviNixMessage
                    Message.Message = "本版面已锁定，不允许访问。"
                    Messages.Add(Message)
                End If
            End If
        End If
        Return Messages
    End Function
End Class
