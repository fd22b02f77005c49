Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports IxneTro.Components

Namespace Controls
    ''' <summary>
    ''' Presents and carries out one moderator action (the query-string Action) on a single topic,
    ''' using a skin template user control as its only child. When child controls are built,
    ''' ChkRequest parses Action, TopicID and the optional ReplyID, loads the topic and runs
    ''' ChkUserPerr, which sets the Can* flags from the comma-separated group setting. If the flag
    ''' for the action is off, the template is hidden and the errors go to the MyValviNixMessage
    ''' control instead. Otherwise InitializeTemplate binds the template's named controls, shows any
    ''' sub-control the action needs and wires Submit. On Submit_Click the posted form is checked by
    ''' ChkBackRequest, copied into an IxneTro.Components.ValviNixPostings object and passed to the
    ''' data layer, and ShowSuccess replaces the form with links back. ForumConfig has to be set
    ''' before child controls are created, because every one of these steps reads it.
    ''' </summary>
    Public Class ValviNixPostings
        Inherits Control
        Implements INamingContainer

        ''' <summary>
        ''' Each Can* flag starts False and is changed only by ChkUserPerr. ChkRequest gates the
        ''' requested action on these flags, and the three pinning flags are also handed on to the
        ''' pinning sub-control and to the posting request.
        ''' </summary>
        Private CanTopicMode As Boolean = False '能否使用专题模式
        Private CanLockTopic As Boolean = False '能否解除锁定
        Private CanMoveTopic As Boolean = False '能否移动帖子
        Private CanDelTopic As Boolean = False  '能否删除帖子   
        Private CanTopTopic As Boolean = False  '是否可以固顶
        Private CanZTopTopic As Boolean = False  '是否可以总固顶
        Private CanQTopTopic As Boolean = False  '是否可以区固顶
        Private CanBestTopic As Boolean = False  '是否可以管理精华 
        Private CanAwardTopic As Boolean = False  '是否可以奖励积分和积分

        ''' <summary>
        ''' Filled in CreateChildControls by splitting the user's group setting on commas.
        ''' ChkUserPerr reads positions as "1" or "0" flags, up to index 50.
        ''' </summary>
        Private GroupSetting() As String   '权限设定

        Private _Template As String '模板文件

        ''' <summary>
        ''' Set by ChkRequest from the query string and reused by Submit_Click on postback. ReplyID
        ''' stays 0 when the query string has none.
        ''' </summary>
        Private Action As String   '取代处理类型
        Private TopicID As Integer  '被取代帖子ID
        Private ReplyID As Integer  '回复ID
        Private TopicMode As ValviNixTopicMode = Nothing '专题模式对象

        Private MyMoveTopic As ValviNixMoveTopic = Nothing '移动主题对象
        Private MyValviNixTopTopic As ValviNixTopTopic = Nothing '固顶模式对象

        ''' <summary>
        ''' Bound by ID from the loaded template in InitializeTemplate, and only on the path where
        ''' ChkRequest found no problem. Until then they are Nothing.
        ''' </summary>
        Private Title As DropDownList '标题列表
        Private Content As TextBox '内容
        Private UserMoney As TextBox '增加或减少的金钱
        Private UserExperience As TextBox '增加或减少的经验
        Private UserAction As DropDownList '操作方式 0、不操作金钱和等级 1、增加金钱和经验 2、减少
        Private SmsContent As TextBox '手机短信
        Private IsSms As CheckBox '是否发送短信
        Private Submit As Button '提交按钮

        ''' <summary>
        ''' Loaded in ChkRequest from TopicID. ChkUserPerr compares its TopicAuthor with the current
        ''' user's name.
        ''' </summary>
        Private Topic As IxneTro.Components.ValviNixTopicList

        Private _ForumConfig As ValviNixCheck.ForumConfig   '论坛配置文件

        ''' <summary>
        ''' Takes a file name relative to the skin folder. CreateChildControls prefixes it with the
        ''' skin's Template path.
        ''' </summary>
        Public WriteOnly Property Template() As String
            Set(ByVal Value As String)
                _Template = Value
            End Set
        End Property

        ''' <summary>
        ''' Must be assigned before child controls are built. The EnsureChildControls override skips
        ''' building while this is Nothing.
        ''' </summary>
        Public WriteOnly Property ForumConfig() As ValviNixCheck.ForumConfig
            Set(ByVal Value As ValviNixCheck.ForumConfig)
                _ForumConfig = Value
            End Set
        End Property

        '检测用户权限
        Private Sub ChkUserPerr()

            '写专题权限
            If (_ForumConfig.ValviNixUser.Master Or _ForumConfig.ValviNixUser.SuperForumMaster Or _ForumConfig.ValviNixUser.IsForumMaster) And GroupSetting(49) = "1" Then  '如果是管理员并且具有专题管理权限
                ' A role only grants a right when the group flag for that right is "1". No branch
                ' in this procedure grants any right from the role alone.
                CanTopicMode = True
            End If
            ' This branch ignores the role entirely. With the flag on, any user whose UserGroupID
            ' is above 3 gets the same right; for example, group 4 with GroupSetting(49) at 1 ends
            ' with CanTopicMode True.
            If GroupSetting(49) = 1 And _ForumConfig.ValviNixUser.UserGroupID > 3 Then '如果是注册会员能发言并且设置了能发专题主题
                CanTopicMode = True
            End If
            ' The FoundUserPer check runs last for each right, so it overrides the two branches
            ' above in both directions. Flag "1" forces True, flag "0" forces False, and any other
            ' value leaves the earlier result.
            If _ForumConfig.ValviNixUser.FoundUserPer And GroupSetting(49) = "1" Then  '如果用户属于特殊身份的用户并且具有专题管理权限
                CanTopicMode = True
            ElseIf _ForumConfig.ValviNixUser.FoundUserPer And GroupSetting(49) = "0" Then '如果不具有专题管理权限
                CanTopicMode = False
            End If

            '解除锁定走贴权限
            If (_ForumConfig.ValviNixUser.Master Or _ForumConfig.ValviNixUser.SuperForumMaster Or _ForumConfig.ValviNixUser.IsForumMaster) And GroupSetting(24) = "1" Then  '如果是管理员并且具有解除锁定　走贴权限
                CanLockTopic = True
            End If
            If GroupSetting(24) = "1" And _ForumConfig.ValviNixUser.UserGroupID > 3 Then '如果是注册会员并且设置了具有解除锁定 走贴权限
                CanLockTopic = True
            End If

            ' For lock, move and delete, a FoundUserPer user is judged by a separate flag on their
            ' own topic (18, 17, 16) and by the general flag (24, 23, 22) on other users' topics.
            ' Ownership is decided by matching UserName to Topic.TopicAuthor, so ChkRequest must
            ' have loaded Topic first.
            If (_ForumConfig.ValviNixUser.FoundUserPer = True And GroupSetting(18) = "1" And _ForumConfig.ValviNixUser.UserName = Topic.TopicAuthor) Then '如果用户属于特殊身份的用户并且正在查看自己发表的帖子
                CanLockTopic = True '具有解除锁定 走贴权限
            ElseIf (_ForumConfig.ValviNixUser.FoundUserPer = True And GroupSetting(18) = "0" And _ForumConfig.ValviNixUser.UserName = Topic.TopicAuthor) Then '用户属于特殊身份的用户并且不具有管该主题理权限
                CanLockTopic = False '不具有管理该主题权限
            End If
            ' The own-topic and other-topic conditions exclude each other, so for a given topic
            ' only one of these two blocks can change the flag.
            If _ForumConfig.ValviNixUser.FoundUserPer And GroupSetting(24) = "1" And _ForumConfig.ValviNixUser.UserName <> Topic.TopicAuthor Then '如果用户属于特殊身份的用户并且具有访解除锁定 走贴权限并且不是自己发的帖子
                CanLockTopic = True '具有解除锁定 走贴权限
            ElseIf _ForumConfig.ValviNixUser.FoundUserPer And GroupSetting(24) = "0" And _ForumConfig.ValviNixUser.UserName <> Topic.TopicAuthor Then
                CanLockTopic = False
            End If

            '移动权限
            If (_ForumConfig.ValviNixUser.Master Or _ForumConfig.ValviNixUser.SuperForumMaster Or _ForumConfig.ValviNixUser.IsForumMaster) And GroupSetting(23) = "1" Then  '如果是管理员并且具有移动权限
                CanMoveTopic = True
            End If
            If GroupSetting(23) = "1" And _ForumConfig.ValviNixUser.UserGroupID > 3 Then '如果是注册会员并且设置了具有移动权限
                CanMoveTopic = True
            End If
            If (_ForumConfig.ValviNixUser.FoundUserPer = True And GroupSetting(17) = "1" And _ForumConfig.ValviNixUser.UserName = Topic.TopicAuthor) Then '如果用户属于特殊身份的用户并且正在查看自己发表的帖子
                CanMoveTopic = True '具有移动权限
            ElseIf (_ForumConfig.ValviNixUser.FoundUserPer = True And GroupSetting(17) = "0" And _ForumConfig.ValviNixUser.UserName = Topic.TopicAuthor) Then '用户属于特殊身份的用户并且不具有管该主题理权限
                CanMoveTopic = False '不具有管理该主题权限
            End If
            If _ForumConfig.ValviNixUser.FoundUserPer And GroupSetting(23) = "1" And _ForumConfig.ValviNixUser.UserName <> Topic.TopicAuthor Then '如果用户属于特殊身份的用户并且具有移动权限并且不是自己发的帖子
                CanMoveTopic = True '具有移动权限
            ElseIf _ForumConfig.ValviNixUser.FoundUserPer And GroupSetting(23) = "0" And _ForumConfig.ValviNixUser.UserName <> Topic.TopicAuthor Then
                CanMoveTopic = False
            End If


            '删除帖子
            If (_ForumConfig.ValviNixUser.Master Or _ForumConfig.ValviNixUser.SuperForumMaster Or _ForumConfig.ValviNixUser.IsForumMaster) And GroupSetting(22) = "1" Then  '如果是管理员并且具有删除帖子权限
                CanDelTopic = True
            End If
            If GroupSetting(22) = "1" And _ForumConfig.ValviNixUser.UserGroupID > 3 Then '如果是注册会员并且具有删除帖子权限
                CanDelTopic = True
            End If
            ' Example: a FoundUserPer user of group 4 has GroupSetting(22) "1" and (16) "0" and is
            ' viewing their own topic. The two blocks above set CanDelTopic True, this block
            ' resets it to False, and the next block is skipped because the names match.
            If (_ForumConfig.ValviNixUser.FoundUserPer = True And GroupSetting(16) = "1" And _ForumConfig.ValviNixUser.UserName = Topic.TopicAuthor) Then '如果用户属于特殊身份的用户并且正在查看自己发表的帖子
                CanDelTopic = True '具有删帖权限
            ElseIf (_ForumConfig.ValviNixUser.FoundUserPer = True And GroupSetting(16) = "0" And _ForumConfig.ValviNixUser.UserName = Topic.TopicAuthor) Then '用户属于特殊身份的用户并且不具有管该主题理权限
                CanDelTopic = False '不具有管理该主题权限
            End If
            If _ForumConfig.ValviNixUser.FoundUserPer And GroupSetting(22) = "1" And _ForumConfig.ValviNixUser.UserName <> Topic.TopicAuthor Then '如果用户属于特殊身份的用户并且具有删帖权限并且不是自己发的帖子
                CanDelTopic = True '具有删帖权限
            ElseIf _ForumConfig.ValviNixUser.FoundUserPer And GroupSetting(22) = "0" And _ForumConfig.ValviNixUser.UserName <> Topic.TopicAuthor Then
                CanDelTopic = False
            End If

            '固顶权限
            If (_ForumConfig.ValviNixUser.Master Or _ForumConfig.ValviNixUser.SuperForumMaster Or _ForumConfig.ValviNixUser.IsForumMaster) And GroupSetting(25) = "1" Then  '如果是管理员并且具有固顶权限
                CanTopTopic = True
            End If
            If GroupSetting(25) = "1" And _ForumConfig.ValviNixUser.UserGroupID > 3 Then '如果是注册会员并且设置了具有固顶权限
                CanTopTopic = True
            End If
            ' The pinning, forum-wide pinning, area pinning, essence and award rights each use a
            ' single flag with no author check, so owning the topic makes no difference to them.
            If _ForumConfig.ValviNixUser.FoundUserPer And GroupSetting(25) = "1" Then  '如果用户属于特殊身份的用户具有固顶权限
                CanTopTopic = True '具有固顶权限
            ElseIf _ForumConfig.ValviNixUser.FoundUserPer And GroupSetting(25) = "0" Then
                CanTopTopic = False
            End If
            '总固顶权限
            If (_ForumConfig.ValviNixUser.Master Or _ForumConfig.ValviNixUser.SuperForumMaster Or _ForumConfig.ValviNixUser.IsForumMaster) And GroupSetting(26) = "1" Then  '如果是管理员并且具有总固顶权限
                CanZTopTopic = True
            End If
            If GroupSetting(26) = "1" And _ForumConfig.ValviNixUser.UserGroupID > 3 Then '如果是注册会员并且设置了具有总固顶权限
                CanZTopTopic = True
            End If
            If _ForumConfig.ValviNixUser.FoundUserPer And GroupSetting(26) = "1" Then  '如果用户属于特殊身份的用户具有总固顶权限
                CanZTopTopic = True '具有总固顶权限
            ElseIf _ForumConfig.ValviNixUser.FoundUserPer And GroupSetting(26) = "0" Then
                CanZTopTopic = False
            End If
            '区固顶权限
            If (_ForumConfig.ValviNixUser.Master Or _ForumConfig.ValviNixUser.SuperForumMaster Or _ForumConfig.ValviNixUser.IsForumMaster) And GroupSetting(50) = "1" Then  '如果是管理员并且具有区固顶权限
                CanQTopTopic = True
            End If
            If GroupSetting(50) = "1" And _ForumConfig.ValviNixUser.UserGroupID > 3 Then '如果是注册会员并且设置了具有区固顶权限
                CanQTopTopic = True
            End If
            If _ForumConfig.ValviNixUser.FoundUserPer And GroupSetting(50) = "1" Then  '如果用户属于特殊身份的用户具有区固顶权限
                CanQTopTopic = True '具有区固顶权限
            ElseIf _ForumConfig.ValviNixUser.FoundUserPer And GroupSetting(50) = "0" Then
                CanQTopTopic = False
            End If

            '设置精华
            If (_ForumConfig.ValviNixUser.Master Or _ForumConfig.ValviNixUser.SuperForumMaster Or _ForumConfig.ValviNixUser.IsForumMaster) And GroupSetting(30) = "1" Then  '如果是管理员并且具有精华权限
                CanBestTopic = True
            End If
            If GroupSetting(30) = "1" And _ForumConfig.ValviNixUser.UserGroupID > 3 Then '如果是注册会员并且设置了具有精华权限
                CanBestTopic = True
            End If
            If _ForumConfig.ValviNixUser.FoundUserPer And GroupSetting(30) = "1" Then  '如果用户属于特殊身份的用户具有精华权限
                CanBestTopic = True '具有精华权限
            ElseIf _ForumConfig.ValviNixUser.FoundUserPer And GroupSetting(30) = "0" Then
                CanBestTopic = False
            End If

            '奖励
            If (_ForumConfig.ValviNixUser.Master Or _ForumConfig.ValviNixUser.SuperForumMaster Or _ForumConfig.ValviNixUser.IsForumMaster) And GroupSetting(27) = "1" Then  '如果是管理员并且具有奖励权限
                CanAwardTopic = True
            End If
            If GroupSetting(27) = "1" And _ForumConfig.ValviNixUser.UserGroupID > 3 Then '如果是注册会员并且设置了具有奖励权限
                CanAwardTopic = True
            End If
            If _ForumConfig.ValviNixUser.FoundUserPer And GroupSetting(27) = "1" Then  '如果用户属于特殊身份的用户具有奖励权限
                CanAwardTopic = True '具有奖励权限
            ElseIf _ForumConfig.ValviNixUser.FoundUserPer And GroupSetting(27) = "0" Then
                CanAwardTopic = False
            End If
        End Sub

        ''' <summary>
        ''' A postback looks up posted fields before the page's Load hands on the config; the
        ''' children wait for it, and the page reads their fields after Load.
        ''' </summary>
        Protected Overrides Sub EnsureChildControls()
            ' CreateChildControls dereferences _ForumConfig, so child creation is simply skipped
            ' until the config is set. The base call builds children once per request, so a later
            ' call after ForumConfig is assigned still builds them.
            If Not _ForumConfig Is Nothing Then MyBase.EnsureChildControls()
        End Sub

        Protected Overrides Sub CreateChildControls()
            ' GroupSetting must be filled before InitializeTemplate runs ChkRequest, because
            ' ChkUserPerr indexes it up to position 50. The setting string therefore needs at
            ' least 51 comma-separated entries, or that lookup throws.
            GroupSetting = Split(_ForumConfig.ValviNixUser.UserGroupSetting, ",")

            ' The field is overwritten here with the skin folder plus the relative name, and that
            ' combined path is what LoadControl loads.
            _Template = _ForumConfig.ValviNixSkin.Template & _Template

            ' InitializeTemplate runs before the loaded control is added to Controls, so its
            ' children are looked up and the Submit handler attached first.
            Dim ctl As Control = Page.LoadControl(_Template)
            InitializeTemplate(ctl)
            Me.Controls.Add(ctl)
        End Sub

        Private Sub InitializeTemplate(ByVal Ctl As Control)
            Dim Temp As ValviNixMessages = ChkRequest()
            ' Any message from ChkRequest means the request is rejected. The template is hidden
            ' and none of its fields are bound, so Submit_Click is never wired for that request.
            If Temp.Count > 0 Then
                Ctl.Visible = False

                ' The message control is looked up in the parent's naming container, so it must
                ' sit beside this control with the ID MyValviNixMessage.
                Dim MyValviNixMessage As ValviNixMessage = Parent.FindControl("MyValviNixMessage")
                MyValviNixMessage.Visible = True
                MyValviNixMessage.DataSource = Temp
            Else
                '初始化模板控件
                Title = Ctl.FindControl("Title")
                ' Each field is found by ID and cast implicitly, so a template without one of
                ' these IDs leaves that field Nothing. ChkBackRequest and Submit_Click read Title,
                ' Content, UserMoney, UserExperience, UserAction and IsSms without checking for
                ' Nothing.
                Content = Ctl.FindControl("Content")
                UserMoney = Ctl.FindControl("UserMoney")
                UserExperience = Ctl.FindControl("UserExperience")
                UserAction = Ctl.FindControl("UserAction")
                SmsContent = Ctl.FindControl("SmsContent")
                IsSms = Ctl.FindControl("IsSms")
                Submit = Ctl.FindControl("Submit")

                ' ActionName labels the form. An Action not matched below leaves its text as the
                ' template set it.
                Dim ActionName As Literal = Ctl.FindControl("ActionName")

                ' Only TopicMode, MoveTopic and TopTopic fetch and show an extra sub-control from
                ' the template; the other actions only change the label.
                Select Case Action
                    Case "TopicMode"
                        TopicMode = Ctl.FindControl("TopicMode")
                        TopicMode.ValviNixForum = _ForumConfig.ValviNixForum
                        TopicMode.Visible = True
                        ActionName.Text = "专题管理"
                    Case "MoveTopic"
                        MyMoveTopic = Ctl.FindControl("MyMoveTopic")
                        MyMoveTopic.Visible = True
                        ActionName.Text = "移动主题"
                    Case "Repair"
                        ActionName.Text = "修复帖子"
                    Case "LockTopic"
                        ActionName.Text = "锁定帖子"
                    Case "UnLockTopic"
                        ActionName.Text = "解除锁定"
                    Case "UpGrade"
                        ActionName.Text = "提升主题"
                    Case "DelTopic"
                        ActionName.Text = "删除主题"
                    Case "TopTopic"
                        ActionName.Text = "编辑固顶"
                        ' The pinning sub-control receives the config and the three pinning flags
                        ' computed by ChkUserPerr. Submit_Click later reads its IsZTop checkbox
                        ' from this same instance.
                        MyValviNixTopTopic = Ctl.FindControl("MyValviNixTopTopic")
                        MyValviNixTopTopic.ForumConfig = _ForumConfig
                        MyValviNixTopTopic.CanZTopTopic = CanZTopTopic
                        MyValviNixTopTopic.CanQTopTopic = CanQTopTopic
                        MyValviNixTopTopic.CanTopTopic = CanTopTopic
                        MyValviNixTopTopic.Visible = True

                    Case "AwardTopic"
                        ActionName.Text = "奖励用户"
                    Case "Punish"
                        ActionName.Text = "惩罚用户"
                    Case "CopyPost"
                        ActionName.Text = "复制帖子"
                End Select


                ' The handler is attached each time the children are built. A click is therefore
                ' only handled on a postback whose query string passes ChkRequest again.
                AddHandler Submit.Click, New EventHandler(AddressOf Submit_Click)

            End If

        End Sub

        ''' <summary>
        ''' Validates the query string and the user's right to the requested action, returning an
        ''' empty collection when everything passes. As side effects it sets Action, TopicID,
        ''' ReplyID and Topic and runs ChkUserPerr, all of which InitializeTemplate and Submit_Click
        ''' rely on.
        ''' </summary>
        Private Function ChkRequest() As ValviNixMessages
            Dim IsError As Boolean = False
            Dim MyValviNixMessages As New ValviNixMessages
            Dim MyValviNixMessage As IxneTro.Components.ValviNixMessage
            Dim Message As String = "参数错误，请指定正确的参数。"

            With HttpContext.Current.Request
                ' A missing Action or TopicID, or a non-integer TopicID or ReplyID, all lead to
                ' the one generic message below, never one message per problem.
                If .QueryString("Action") = "" Then
                    IsError = True
                Else
                    Action = .QueryString("Action")
                End If

                If .QueryString("TopicID") = "" Then
                    IsError = True
                ElseIf Not _ForumConfig.ValviNixIsInteger(.QueryString("TopicID")) Then
                    IsError = True
                Else
                    TopicID = CInt(.QueryString("TopicID"))
                End If

                If Not IsError Then
                    ' ReplyID is optional and is only inspected once Action and TopicID are valid.
                    ' When absent it stays 0, which Submit_Click sends on as PostID.
                    If .QueryString("ReplyID") <> "" Then
                        If Not _ForumConfig.ValviNixIsInteger(.QueryString("ReplyID")) Then
                            IsError = True
                        Else
                            ReplyID = CInt(.QueryString("ReplyID"))
                        End If
                    End If
                End If

                If IsError Then
                    MyValviNixMessage = New IxneTro.Components.ValviNixMessage
                    MyValviNixMessage.Message = Message
                    MyValviNixMessages.Add(MyValviNixMessage)
                Else
                    ' The loaded topic is treated as not found when its TopicID is 0, and that is
                    ' the only existence test before the permissions are checked.
                    Topic = _ForumConfig.IIxneTroData.ValviNixGetSingerTopic(TopicID)

                    If Topic.TopicID = 0 Then
                        IsError = True
                        MyValviNixMessage = New IxneTro.Components.ValviNixMessage
                        MyValviNixMessage.Message = "您查找的数据暂不存在！"
                        MyValviNixMessages.Add(MyValviNixMessage)
                    End If
                End If

                If Not IsError Then
                    '检查权限
                    ChkUserPerr()

                    ' Each action is gated by one flag. UnLockTopic and UpGrade reuse
                    ' CanLockTopic, Punish reuses CanAwardTopic and CopyPost uses CanBestTopic.
                    ' TopTopic passes if any of the three pinning flags is set, and Repair only
                    ' needs a UserID other than 0. An Action not listed here adds no message and
                    ' is accepted.
                    Select Case Action
                        Case "TopicMode"
                            If Not CanTopicMode Then
                                IsError = True
                                MyValviNixMessage = New IxneTro.Components.ValviNixMessage
                                MyValviNixMessage.Message = "你没有专题管理的权限。"
                                MyValviNixMessages.Add(MyValviNixMessage)
                            End If
                        Case "MoveTopic"
                            If Not CanMoveTopic Then
                                IsError = True
                                MyValviNixMessage = New IxneTro.Components.ValviNixMessage
                                MyValviNixMessage.Message = "你没有移动专题的权限。"
                                MyValviNixMessages.Add(MyValviNixMessage)
                            End If
                        Case "Repair"
                            If _ForumConfig.ValviNixUser.UserID = 0 Then
                                IsError = True
                                MyValviNixMessage = New IxneTro.Components.ValviNixMessage
                                MyValviNixMessage.Message = "你没有修复帖子的权限。"
                                MyValviNixMessages.Add(MyValviNixMessage)
                            End If
                        Case "LockTopic"
                            If Not CanLockTopic Then
                                IsError = True
                                MyValviNixMessage = New IxneTro.Components.ValviNixMessage
                                MyValviNixMessage.Message = "你没有锁定帖子的权限。"
                                MyValviNixMessages.Add(MyValviNixMessage)
                            End If
                        Case "UnLockTopic"
                            If Not CanLockTopic Then
                                IsError = True
                                MyValviNixMessage = New IxneTro.Components.ValviNixMessage
                                MyValviNixMessage.Message = "你没有解除锁定帖子的权限。"
                                MyValviNixMessages.Add(MyValviNixMessage)
                            End If
                        Case "UpGrade"
                            If Not CanLockTopic Then
                                IsError = True
                                MyValviNixMessage = New IxneTro.Components.ValviNixMessage
                                MyValviNixMessage.Message = "你没有提升帖子的权限。"
                                MyValviNixMessages.Add(MyValviNixMessage)
                            End If
                        Case "DelTopic"
                            If Not CanDelTopic Then
                                IsError = True
                                MyValviNixMessage = New IxneTro.Components.ValviNixMessage
                                MyValviNixMessage.Message = "你没有删除专题的权限。"
                                MyValviNixMessages.Add(MyValviNixMessage)
                            End If
                        Case "TopTopic"
                            ' Example: with only CanQTopTopic True the condition is False and the
                            ' request passes; the sub-control still receives all three flags.
                            If Not CanTopTopic And Not CanQTopTopic And Not CanZTopTopic Then
                                IsError = True
                                MyValviNixMessage = New IxneTro.Components.ValviNixMessage
                                MyValviNixMessage.Message = "你没有固顶操作的权限。"
                                MyValviNixMessages.Add(MyValviNixMessage)
                            End If
                        Case "AwardTopic"
                            If Not CanAwardTopic Then
                                IsError = True
                                MyValviNixMessage = New IxneTro.Components.ValviNixMessage
                                MyValviNixMessage.Message = "你没有奖励发帖用户的权限。"
                                MyValviNixMessages.Add(MyValviNixMessage)
                            End If
                        Case "Punish"
                            If Not CanAwardTopic Then
                                IsError = True
                                MyValviNixMessage = New IxneTro.Components.ValviNixMessage
                                MyValviNixMessage.Message = "你没有惩罚发帖用户的权限。"
                                MyValviNixMessages.Add(MyValviNixMessage)
                            End If
                        Case "CopyPost"
                            If Not CanBestTopic Then
                                IsError = True
                                MyValviNixMessage = New IxneTro.Components.ValviNixMessage
                                MyValviNixMessage.Message = "你没有复制帖子的权限。"
                                MyValviNixMessages.Add(MyValviNixMessage)
                            End If

                    End Select

                End If
            End With

            MyValviNixMessage = Nothing
            Return MyValviNixMessages
        End Function

        ''' <summary>
        ''' Runs on postback after InitializeTemplate has bound the fields. It relies on the Action,
        ''' TopicID, ReplyID and Can* flags that ChkRequest computed for this same request.
        ''' </summary>
        Public Sub Submit_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim Temp As ValviNixMessages = ChkBackRequest()
            If Temp.Count > 0 Then
                ' Unlike InitializeTemplate, this path hides the whole control and finds the
                ' message control through the Page, so it must also be reachable by ID from the
                ' page's naming container.
                Me.Visible = False

                Dim MyValviNixMessage As ValviNixMessage = Page.FindControl("MyValviNixMessage")
                MyValviNixMessage.Visible = True
                MyValviNixMessage.DataSource = Temp
            Else
                '实例化对象
                Dim ValviNixPostings As New IxneTro.Components.ValviNixPostings
                '获得基本属性
                ValviNixPostings.TopicID = TopicID '主题ID
                ValviNixPostings.PostID = ReplyID
                ValviNixPostings.Action = Action '行为
                ValviNixPostings.ForumID = _ForumConfig.ValviNixForum.ForumID
                ' UserAction 1 adds the entered amounts and 2 subtracts them; any other value
                ' leaves UserMoney and UserExperience unset on the request. For example, UserMoney
                ' "50" with UserAction 2 gives -50.
                If UserAction.SelectedValue = 1 Then
                    ValviNixPostings.UserMoney = CInt(UserMoney.Text.Replace("'", "").Trim)
                    ValviNixPostings.UserExperience = CInt(UserExperience.Text.Replace("'", "").Trim)
                ElseIf UserAction.SelectedValue = 2 Then
                    ValviNixPostings.UserMoney = 0 - CInt(UserMoney.Text.Replace("'", "").Trim)
                    ValviNixPostings.UserExperience = 0 - CInt(UserExperience.Text.Replace("'", "").Trim)
                End If
                ValviNixPostings.Operater = _ForumConfig.ValviNixUser.UserName '设置操作员
                If IsSms.Checked Then
                    ValviNixPostings.SendSms = True
                End If
                ' A preset reason chosen in Title takes priority over the free text in Content.
                ' Apostrophes are removed from whichever one is used, and the result is stored as
                ' SucMsg.
                If Title.SelectedValue = "" Then
                    ValviNixPostings.SucMsg = Content.Text.Trim.Replace("'", "")
                Else
                    ValviNixPostings.SucMsg = Title.SelectedValue.Replace("'", "") '获得操作成功后的消息
                End If


                ' Only TopicMode, MoveTopic and TopTopic add fields here. The empty cases send
                ' only the common fields set above.
                Select Case Action
                    Case "TopicMode"
                        ' The value is read from the raw posted form by the name TopicMode, not
                        ' through a server control. CByte raises an exception for non-numeric text
                        ' or a number outside 0 to 255.
                        ValviNixPostings.TopicMode = CByte(HttpContext.Current.Request.Form("TopicMode"))
                    Case "LockTopic"
                    Case "UnLockTopic"
                    Case "UpGrade"
                    Case "DelTopic"

                    Case "MoveTopic"
                        ' The target forum comes from the posted form field named ForumID, so it
                        ' depends on the field name the move sub-control renders.
                        ValviNixPostings.TopForumID = HttpContext.Current.Request.Form("ForumID")
                    Case "TopTopic"
                        ' IsZTop is searched inside the first child of the pinning sub-control
                        ' configured in InitializeTemplate. The three pinning flags travel with
                        ' the request beside its checked state.
                        Dim chk As CheckBox = MyValviNixTopTopic.Controls(0).FindControl("IsZTop")
                        If chk.Checked Then
                            ValviNixPostings.TopTopicList = True
                        Else
                            ValviNixPostings.TopTopicList = False
                        End If
                        ValviNixPostings.CanZTopTopic = CanZTopTopic
                        ValviNixPostings.CanQTopTopic = CanQTopTopic
                        ValviNixPostings.CanTopTopic = CanTopTopic
                        ValviNixPostings.TopForumID = HttpContext.Current.Request.Form("ForumID")

                    Case "AwardTopic"
                    Case "Punish"
                    Case "CopyPost"

                End Select

                ' The data layer performs the action and returns whether it succeeded. On False
                ' nothing is shown and the form stays visible.
                If _ForumConfig.IIxneTroData.ValviNixPostings(ValviNixPostings) Then

                    ShowSuccess(ValviNixPostings.SucMsg)
                End If


                ValviNixPostings = Nothing
            End If

        End Sub

        ''' <summary>
        ''' Checks the posted form and, unlike ChkRequest, collects each problem as its own message.
        ''' A reason is required only when no preset Title is chosen, and the amounts must be
        ''' present and integers only when UserAction is above 0. Example: UserAction 1 with
        ''' UserMoney blank and UserExperience "x" yields two messages.
        ''' </summary>
        Private Function ChkBackRequest() As ValviNixMessages
            Dim MyValviNixMessages As New ValviNixMessages
            Dim MyValviNixMessage As IxneTro.Components.ValviNixMessage

            If Title.SelectedValue = "" Then
                If Content.Text.Trim = "" Then
                    MyValviNixMessage = New IxneTro.Components.ValviNixMessage
                    MyValviNixMessage.Message = "请写明操作原因。"
                    MyValviNixMessages.Add(MyValviNixMessage)
                End If
            End If

            If UserAction.SelectedValue > 0 Then

                If UserMoney.Text.Trim = "" Then
                    MyValviNixMessage = New IxneTro.Components.ValviNixMessage
                    MyValviNixMessage.Message = "请写明金钱数。"
                    MyValviNixMessages.Add(MyValviNixMessage)
                ElseIf Not _ForumConfig.ValviNixIsInteger(UserMoney.Text.Trim) Then
                    MyValviNixMessage = New IxneTro.Components.ValviNixMessage
                    MyValviNixMessage.Message = "金钱数必须为整数。"
                    MyValviNixMessages.Add(MyValviNixMessage)
                End If

                If UserExperience.Text.Trim = "" Then
                    MyValviNixMessage = New IxneTro.Components.ValviNixMessage
                    MyValviNixMessage.Message = "请写明经验值。"
                    MyValviNixMessages.Add(MyValviNixMessage)
                ElseIf Not _ForumConfig.ValviNixIsInteger(UserExperience.Text.Trim) Then
                    MyValviNixMessage = New IxneTro.Components.ValviNixMessage
                    MyValviNixMessage.Message = "经验值必须为整数。"
                    MyValviNixMessages.Add(MyValviNixMessage)
                End If
            End If

            Return MyValviNixMessages
        End Function

        ''' <summary>
        ''' Replaces the form with a success notice and two links, one back to the forum's topic
        ''' list and one back to this topic, built from ForumID and TopicID.
        ''' </summary>
        Private Sub ShowSuccess(ByVal SucMsg As String)
            Dim MyValviNixMessages As New ValviNixMessages
            Dim MyValviNixMessage As IxneTro.Components.ValviNixMessage

            MyValviNixMessage = New IxneTro.Components.ValviNixMessage
            MyValviNixMessage.Message = "操作成功"
            MyValviNixMessages.Add(MyValviNixMessage)

            MyValviNixMessage = New IxneTro.Components.ValviNixMessage
            MyValviNixMessage.Message = "<a href=""ValviNixTopicList.aspx?ForumID=" & _ForumConfig.ValviNixForum.ForumID & """>返回帖子列表</a>"
            MyValviNixMessages.Add(MyValviNixMessage)

            MyValviNixMessage = New IxneTro.Components.ValviNixMessage
            MyValviNixMessage.Message = "<a href=""ValviNixShowPost.aspx?ForumID=" & _ForumConfig.ValviNixForum.ForumID & "&TopicID=" & TopicID & """>返回主题</a>"
            MyValviNixMessages.Add(MyValviNixMessage)


            Me.Visible = False
            Dim MyValviNixMessageControl As ValviNixMessage = Page.FindControl("MyValviNixMessage")
            ' MessageType is set to 1 only on this success path; the two error paths leave it
            ' unchanged.
            MyValviNixMessageControl.MessageType = 1
            MyValviNixMessageControl.Visible = True
            MyValviNixMessageControl.DataSource = MyValviNixMessages

            MyValviNixMessage = Nothing
            MyValviNixMessages = Nothing
        End Sub

    End Class
End Namespace
