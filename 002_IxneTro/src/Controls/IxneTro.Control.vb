Imports System.Web
Imports System.Web.Caching
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Controls
''' <summary>
''' 管理日志
''' </summary>
    Public Class ValviNix_Event
        Inherits Control

        ''' <summary>
        ''' Relative path of the user control that supplies this control's markup, loaded through
        ''' Page.LoadControl; the Template setter replaces it and must run before child controls are
        ''' built.
        ''' </summary>
        Private _Template As String = "Images/ValviNix/Template/ValviNix_Event.ascx"
        ''' <summary>
        ''' No default is given, so the page must set ControlName to the ID of the Repeater inside
        ''' the template before CreateChildControls runs, or the lookup in InitializeTemplate finds
        ''' nothing.
        ''' </summary>
        Private _ControlName As String
        Private _DataSource As IxneTro.Components.ValviNixLogs
        ''' <summary>
        ''' Caption literal that sits above the log list; it is filled from the LogType query value
        ''' on every build of the template.
        ''' </summary>
        Private LitLogType As Literal

        Public WriteOnly Property Template() As String
            Set(ByVal Value As String)
                _Template = Value
            End Set
        End Property

        Public WriteOnly Property DataSource() As IxneTro.Components.ValviNixLogs
            Set(ByVal Value As IxneTro.Components.ValviNixLogs)
                _DataSource = Value
            End Set
        End Property

        Public WriteOnly Property ControlName() As String
            Set(ByVal Value As String)
                _ControlName = Value
            End Set
        End Property

        ''' <summary>
        ''' 初始化
        ''' </summary>
        Protected Overrides Sub OnInit(ByVal e As EventArgs)
            MyBase.OnInit(e)
        End Sub

        ''' <summary>
        ''' 载入事件处理程序
        ''' </summary>
        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
        End Sub

        ''' <summary>
        ''' PreRender
        ''' </summary>
        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
        End Sub

        ''' <summary>
        ''' 创建子控件
        ''' </summary>
        Protected Overrides Sub CreateChildControls()
            ' Page is cast to TemplateControl to load the template, then its children are looked
            ' up and filled before it joins this control's tree; once added, it catches up on the
            ' page events that have already passed.
            Dim ctl As Control = _
            CType(Page, UI.TemplateControl).LoadControl(_Template)
            InitializeTemplate(ctl)
            Controls.Add(ctl)
        End Sub

        Private Sub InitializeTemplate(ByVal ctl As Control)
            ' The Repeater is found by the configurable ControlName, while the caption literal is
            ' found by the fixed ID "LitLogType", so the template must contain both.
            Dim EventList As Repeater = CType(ctl.FindControl(_ControlName), Repeater)
            LitLogType = CType(ctl.FindControl("LitLogType"), Literal)

            ' An absent LogType parameter gives Nothing, which matches none of "1" to "5" and
            ' falls to Case Else; for example ?LogType=3 shows the pinned-post caption, and
            ' ?LogType=9 shows the all-logs caption.
            Select Case HttpContext.Current.Request.QueryString("LogType")
                Case "1"
                    LitLogType.Text = "后台日志"
                Case "2"
                    LitLogType.Text = "贴子管理日志：包括除固顶相关的对贴子的所有操作。"
                Case "3"
                    LitLogType.Text = "固顶操作日志"
                Case "4"
                    LitLogType.Text = "用户奖惩日志"
                Case "5"
                    LitLogType.Text = "用户处理日志：包括屏蔽、锁定、封IP和解除。"
                Case Else
                    LitLogType.Text = "所有日志"
            End Select

            ' Binding runs inside CreateChildControls, so DataSource must be assigned before child
            ' controls are first built; a later assignment is not rebound.
            EventList.DataSource = _DataSource
            EventList.DataBind()
        End Sub
    End Class

''' <summary>
''' 论坛友情链接列表
''' </summary>
    Public Class ValviNix_Link
        Inherits Control

        Private _Template As String = "Images/ValviNix/Template/ValviNix_Link.ascx"
        Private _ControlName As String
        Private _DataSource As IxneTro.Components.ValviNixLinks

        Public WriteOnly Property Template() As String
            Set(ByVal Value As String)
                _Template = Value
            End Set
        End Property

        Public WriteOnly Property DataSource() As IxneTro.Components.ValviNixLinks
            Set(ByVal Value As IxneTro.Components.ValviNixLinks)
                _DataSource = Value
            End Set
        End Property

        Public WriteOnly Property ControlName() As String
            Set(ByVal Value As String)
                _ControlName = Value
            End Set
        End Property

        ''' <summary>
        ''' 初始化
        ''' </summary>
        Protected Overrides Sub OnInit(ByVal e As EventArgs)
            MyBase.OnInit(e)
        End Sub

        ''' <summary>
        ''' 载入事件处理程序
        ''' </summary>
        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
        End Sub

        ''' <summary>
        ''' PreRender
        ''' </summary>
        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
        End Sub

        ''' <summary>
        ''' 创建子控件
        ''' </summary>
        Protected Overrides Sub CreateChildControls()
            ' Same load, fill and add order as ValviNix_Event, but with no caption: only the
            ' Repeater named by ControlName is bound.
            Dim ctl As Control = _
            CType(Page, UI.TemplateControl).LoadControl(_Template)
            InitializeTemplate(ctl)
            Controls.Add(ctl)
        End Sub

        Private Sub InitializeTemplate(ByVal ctl As Control)
            Dim LinkList As Repeater = CType(ctl.FindControl(_ControlName), Repeater)
            ' The Repeater is bound when children are created, so the DataSource setter must run
            ' before EnsureChildControls or rendering triggers creation.
            LinkList.DataSource = _DataSource
            LinkList.DataBind()
        End Sub
    End Class

''' <summary>
''' 添加，修改版主信息
''' </summary>
    Public Class ValviNixAddForumMaster
        Inherits Control
        Implements INamingContainer

        ''' <summary>
        ''' Shared source of data access, validation and the signed-in user; CreateChildControls is
        ''' held back until it is set, and Submit_Click uses it for every save and log call.
        ''' </summary>
        Private _ForumConfig As IxneTro.ValviNixCheck.ForumConfig
        Private _Template As String = "Images/ValviNix/Template/ValviNixAddForumMaster.ascx"
        ''' <summary>
        ''' Defaults to False, so the control works in edit mode, loading an existing master by
        ''' ?ID=, unless the page sets IsAdd to True.
        ''' </summary>
        Private _IsAdd As Boolean = False
        ''' <summary>
        ''' Filled by InitializeTemplate from the template by fixed IDs; Submit_Click reads them on
        ''' postback, which is why the children must be rebuilt on every request.
        ''' </summary>
        Private UserName, ReadMe As TextBox
        Private IsMainMaster, IsPassed As RadioButtonList
        Private ActionName As Literal
        Private Submit As Button

        ''' <summary>
        ''' 设置ForumConfig
        ''' </summary>
        Public WriteOnly Property ForumConfig() As IxneTro.ValviNixCheck.ForumConfig
            Set(ByVal Value As IxneTro.ValviNixCheck.ForumConfig)
                _ForumConfig = Value
            End Set
        End Property

        ''' <summary>
        ''' 设置模板位置
        ''' </summary>
        Public WriteOnly Property Template() As String
            Set(ByVal Value As String)
                _Template = Value
            End Set
        End Property

        ''' <summary>
        ''' 设置添加标识
        ''' </summary>
        Public WriteOnly Property IsAdd() As Boolean
            Set(ByVal Value As Boolean)
                _IsAdd = Value
            End Set
        End Property

        ''' <summary>
        ''' A postback looks up posted fields before the page's Load hands on the config; the
        ''' children wait for it, and the page reads their fields after Load.
        ''' </summary>
        Protected Overrides Sub EnsureChildControls()
            If Not _ForumConfig Is Nothing Then MyBase.EnsureChildControls()
        End Sub

        ''' <summary>
        ''' 创建子控件
        ''' </summary>
        Protected Overrides Sub CreateChildControls()
            ' LoadControl, the lookups in InitializeTemplate and Controls.Add run in that order,
            ' so template fields are prefilled before the template catches up on the page
            ' lifecycle.
            Dim ctl As Control = _
            CType(Page, UI.TemplateControl).LoadControl(_Template)
            InitializeTemplate(ctl)
            Controls.Add(ctl)
        End Sub

        Private Sub InitializeTemplate(ByVal ctl As Control)
            UserName = CType(ctl.FindControl("UserName"), TextBox)
            ReadMe = CType(ctl.FindControl("ReadMe"), TextBox)
            Submit = CType(ctl.FindControl("Submit"), Button)
            ActionName = CType(ctl.FindControl("ActionName"), Literal)
            IsPassed = CType(ctl.FindControl("IsPassed"), RadioButtonList)
            IsMainMaster = CType(ctl.FindControl("IsMainMaster"), RadioButtonList)

            ' The flag selects the caption and button text, and only edit mode prefills the form
            ' from the database, so an add form starts empty.
            If _IsAdd = False Then
                ActionName.Text = "修改版主资料"
                Submit.Text = " 更 新 "
                ShowMaster()
            Else
                ActionName.Text = "添加论坛版主"
                Submit.Text = " 添 加 "
            End If

            ' The handler is attached each time the children are built; on postback the rebuilt
            ' button needs it before the page raises its click event.
            AddHandler Submit.Click, AddressOf Submit_Click
        End Sub

        ''' <summary>
        ''' 显示指定版主信息
        ''' </summary>
        Private Sub ShowMaster()
            Dim HasError As Boolean = False
            With HttpContext.Current.Request
                ' The record is loaded only when ?ID= is present and passes ValviNixIsInteger;
                ' otherwise ShowMaster silently leaves the form empty, and Submit_Click repeats
                ' the same check before saving.
                If .QueryString("ID") = "" Then
                    HasError = True
                Else
                    If Not _ForumConfig.ValviNixIsInteger(.QueryString("ID")) Then
                        HasError = True
                    End If
                End If

                If Not HasError Then
                    Dim MyMaster As IxneTro.Components.ValviNixForumMaster = _
                         _ForumConfig.IIxneTroData.ValviNix_GetSingerMaster(CInt(.QueryString("ID")))
                    ' The data call reports "not found" as a master whose ID is 0, not as Nothing,
                    ' so this comparison is the only existence test.
                    If MyMaster.ID = 0 Then
                        MyMaster = Nothing
                        ' Server.Transfer ends execution of the current request, so the message
                        ' page replaces this form and nothing after the call runs.
                        HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=论坛暂时没有你要找的数据。")
                    Else
                        UserName.Text = MyMaster.UserName
                        ' The user name is shown but not editable in edit mode; the update path in
                        ' Submit_Click never reads UserName.
                        UserName.Enabled = False
                        ReadMe.Text = MyMaster.ReadMe

                        ' Radio item index 1 stands for True and index 0 for False; Submit_Click
                        ' reads the choice back as SelectedValue equal to 1, so the template's
                        ' item order and values must agree.
                        If MyMaster.IsMainMaster = True Then
                            IsMainMaster.Items(1).Selected = True
                        Else
                            IsMainMaster.Items(0).Selected = True
                        End If

                        If MyMaster.IsPassed Then
                            IsPassed.Items(1).Selected = True
                        Else
                            IsPassed.Items(0).Selected = True
                        End If

                        MyMaster = Nothing
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' 提交
        ''' </summary>
        Private Sub Submit_Click(ByVal sender As Object, ByVal e As EventArgs)
            ' ErrMessage starts as Nothing; VB string comparison treats Nothing as equal to "", so
            ' the first failure assigns its text and later ones append with a comma.
            Dim ErrMessage As String
            Dim HasError As Boolean = False
            With HttpContext.Current.Request
                ' Only edit mode needs ?ID=, because it names the record being updated; ?ForumID=
                ' is required in both modes, for example ?ForumID=3 to add and ?ID=7&ForumID=3 to
                ' edit.
                If _IsAdd = False Then
                    If .QueryString("ID") = "" Then
                        HasError = True
                    Else
                        If Not _ForumConfig.ValviNixIsInteger(.QueryString("ID")) Then
                            HasError = True
                        End If
                    End If
                End If

                If .QueryString("ForumID") = "" Then
                    HasError = True
                Else
                    If Not _ForumConfig.ValviNixIsInteger(.QueryString("ForumID")) Then
                        HasError = True
                    End If
                End If

                If HasError Then
                    ' A bad or missing ID or ForumID stops here with a generic parameter message,
                    ' before any form field is checked.
                    HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=请指定正确的参数。")
                Else
                    ' The user name is required only when adding; ReadMe is required in both
                    ' modes.
                    If _IsAdd = True Then
                        If UserName.Text.Trim = "" Then
                            HasError = True
                            ErrMessage = "请输入版主在论坛的注册ID。"
                        End If
                    End If
                    If ReadMe.Text.Trim = "" Then
                        HasError = True
                        ' Example: adding with both boxes blank yields the user-name message, then
                        ' a comma, then the introduction message, all carried in the ErrMessages
                        ' parameter.
                        If ErrMessage = "" Then
                            ErrMessage = "请输入版主介绍。"
                        Else
                            ErrMessage &= ",请输入版主介绍。"
                        End If
                    End If

                    If HasError Then
                        HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & ErrMessage)
                    Else
                        Dim ForumMaster As IxneTro.Components.ValviNixForumMaster = New IxneTro.Components.ValviNixForumMaster
                        If _IsAdd = True Then
                            ' Each single quote is removed after trimming, so " ab'c " is stored
                            ' as "abc"; ReadMe gets the same treatment below.
                            ForumMaster.UserName = UserName.Text.Trim.Replace("'", "")
                            ' CDbl parses the selected radio value; "1" sets True and any other
                            ' number sets False, and the same rule is applied in both branches.
                            If CDbl(IsMainMaster.SelectedValue) = 1 Then
                                ForumMaster.IsMainMaster = True
                            Else
                                ForumMaster.IsMainMaster = False
                            End If
                            If CDbl(IsPassed.SelectedValue) = 1 Then
                                ForumMaster.IsPassed = True
                            Else
                                ForumMaster.IsPassed = False
                            End If
                        Else
                            ' Update mode identifies the record by the query-string ID and leaves
                            ' UserName unset, since that name cannot change.
                            ForumMaster.ID = CInt(.QueryString("ID"))
                            If CDbl(IsMainMaster.SelectedValue) = 1 Then
                                ForumMaster.IsMainMaster = True
                            Else
                                ForumMaster.IsMainMaster = False
                            End If
                            If CDbl(IsPassed.SelectedValue) = 1 Then
                                ForumMaster.IsPassed = True
                            Else
                                ForumMaster.IsPassed = False
                            End If
                        End If
                        ForumMaster.ReadMe = ReadMe.Text.Trim.Replace("'", "")
                        ' ForumID is taken from the query string in both modes, so the forum a
                        ' master belongs to comes from the URL, not from the form.
                        ForumMaster.ForumID = CInt(.QueryString("ForumID"))

                        ' The mode argument is 2 when adding and 1 when updating; the result is a
                        ' Byte, so it is never negative and the two branches below cover every
                        ' value.
                        Dim IntReturnVal As Byte
                        If _IsAdd = True Then
                            IntReturnVal = _ForumConfig.IIxneTroData.ValviNix_SaveForumMaster(2, ForumMaster)
                        Else
                            IntReturnVal = _ForumConfig.IIxneTroData.ValviNix_SaveForumMaster(1, ForumMaster)
                        End If

                        ' A result of 0 is reported as "the user does not exist on the forum"; any
                        ' nonzero result counts as success.
                        If IntReturnVal = 0 Then
                            HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=论坛上不存在你要添加的用户。")
                        ElseIf IntReturnVal > 0 Then
                            ' Only a result of 2 removes the "GetAllForum" cache entry and then
                            ' calls GetAllForum with the skin's NomalPath; results of 1 and 3 or
                            ' more skip both steps.
                            If IntReturnVal = 2 Then
                                Dim ChCacheObj As Cache = HttpContext.Current.Cache
                                ChCacheObj.Remove("GetAllForum")
                                _ForumConfig.IIxneTroData.GetAllForum(_ForumConfig.ValviNixSkin.NomalPath)
                            End If

                            ' The log entry is written before Server.Transfer, because the
                            ' transfer ends the request and nothing after it runs; edits are
                            ' logged by record ID and additions by user name.
                            If _IsAdd = False Then
                                _ForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "更新版主<b>[" & CStr(ForumMaster.ID) & "]</b>资料", 1, _ForumConfig.ValviNixUser.UserName, .CurrentExecutionFilePath)
                                HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=更新版主<b>[" & CStr(ForumMaster.ID) & "]</b>资料成功！")
                            Else
                                _ForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "添加版主<b>[" & ForumMaster.UserName & "]</b>资料", 1, _ForumConfig.ValviNixUser.UserName, .CurrentExecutionFilePath)
                                HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=添加版主<b>[" & ForumMaster.UserName & "]</b>资料成功！")
                            End If
                        End If
                    End If
                End If
            End With
        End Sub
    End Class

''' <summary>
''' 添加用户等级
''' </summary>
    Public Class ValviNixAddGrade
        Inherits Control
        Implements INamingContainer

        Private _ForumConfig As IxneTro.ValviNixCheck.ForumConfig
        Private _Template As String = "Images/ValviNix/Template/ValviNixAddGrade.ascx"
        Private UserGradeName, LeastPost, UserGradePic As TextBox
        Private Submit_Add As Button
        ''' <summary>
        ''' Child control of the project's own ValviNixUserGroups type, found in the template and
        ''' given the list of user groups as its data source.
        ''' </summary>
        Private MyValviNixUserGroups As ValviNixUserGroups

        ''' <summary>
        ''' 设置ForumConfig
        ''' </summary>
        Public WriteOnly Property ForumConfig() As IxneTro.ValviNixCheck.ForumConfig
            Set(ByVal Value As IxneTro.ValviNixCheck.ForumConfig)
                _ForumConfig = Value
            End Set
        End Property

        ''' <summary>
        ''' 设置模板位置
        ''' </summary>
        Public WriteOnly Property Template() As String
            Set(ByVal Value As String)
                _Template = Value
            End Set
        End Property

        ''' <summary>
        ''' A postback looks up posted fields before the page's Load hands on the config; the
        ''' children wait for it, and the page reads their fields after Load.
        ''' </summary>
        Protected Overrides Sub EnsureChildControls()
            ' InitializeTemplate always reads _ForumConfig to fetch user groups, so building the
            ' children before the config arrives would dereference Nothing.
            If Not _ForumConfig Is Nothing Then MyBase.EnsureChildControls()
        End Sub

        ''' <summary>
        ''' 创建子控件
        ''' </summary>
        Protected Overrides Sub CreateChildControls()
            Dim ctl As Control = CType(Page, UI.TemplateControl).LoadControl(_Template)
            InitializeTemplate(ctl)
            Controls.Add(ctl)
        End Sub

        ''' <summary>
        ''' 初始化模板
        ''' </summary>
        Private Sub InitializeTemplate(ByVal ctl As Control)
            UserGradeName = CType(ctl.FindControl("UserGradeName"), TextBox)
            LeastPost = CType(ctl.FindControl("LeastPost"), TextBox)
            UserGradePic = CType(ctl.FindControl("UserGradePic"), TextBox)
            Submit_Add = CType(ctl.FindControl("Submit_Add"), Button)
            MyValviNixUserGroups = CType(ctl.FindControl("MyValviNixUserGroups"), ValviNixUserGroups)

            ' Only DataSource is assigned here; this control makes no DataBind call on the group
            ' control.
            MyValviNixUserGroups.DataSource = _ForumConfig.IIxneTroData.ValviNixUserGroups()
            ' Attached on every build so the rebuilt button raises Submit_Add_Click on postback.
            AddHandler Submit_Add.Click, AddressOf Submit_Add_Click
        End Sub

        ''' <summary>
        ''' 添加
        ''' </summary>
        Public Sub Submit_Add_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim HasError As Boolean = False
            ' Starts as Nothing, which compares equal to "", so the first failing check assigns
            ' and each later one appends ",message".
            Dim ErrMessage As String
            With HttpContext.Current.Request
                ' The chosen group comes from the raw posted field UserGroupID in Request.Form,
                ' not from a child control property, so that field name must appear in the posted
                ' form.
                If .Form("UserGroupID") = "" Then
                    HasError = True
                    ErrMessage = "请选择此等级所属的用户组。"
                End If

                If UserGradeName.Text.Trim = "" Then
                    HasError = True
                    If ErrMessage <> "" Then
                        ErrMessage &= ",请输入用户等级名称。"
                    Else
                        ErrMessage = "请输入用户等级名称。"
                    End If
                End If

                ' The integer check runs only when the box is non-empty, so one field never yields
                ' two messages; for example "12a" gives only the must-be-integer message.
                If LeastPost.Text.Trim = "" Then
                    HasError = True
                    If ErrMessage <> "" Then
                        ErrMessage &= ",请输入用户等级最少发帖数。"
                    Else
                        ErrMessage = "请输入用户等级最少发帖数。"
                    End If
                Else
                    If Not _ForumConfig.ValviNixIsInteger(LeastPost.Text.Trim) Then
                        HasError = True
                        If ErrMessage <> "" Then
                            ErrMessage &= ",用户等级最少发帖数必须为整数。"
                        Else
                            ErrMessage = "用户等级最少发帖数必须为整数。"
                        End If
                    End If
                End If

                If UserGradePic.Text.Trim = "" Then
                    HasError = True
                    If ErrMessage <> "" Then
                        ErrMessage &= ",请输入用户等级图片。"
                    Else
                        ErrMessage = "请输入用户等级图片。"
                    End If
                End If

                ' Every field is checked before this test, so a single transfer reports all
                ' failures together.
                If HasError Then
                    HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & ErrMessage)
                Else
                    Dim ForumUserGrade As IxneTro.Components.ValviNixUserGrade = New IxneTro.Components.ValviNixUserGrade
                    ' CInt is reached only after the UserGroupID emptiness check and the LeastPost
                    ' ValviNixIsInteger check have both passed.
                    ForumUserGrade.UserGroupID = CInt(.Form("UserGroupID"))
                    ' The text has its single quotes removed before trimming, the reverse of the
                    ' order used in ValviNixAddForumMaster, so "ab'c" becomes "abc".
                    ForumUserGrade.UserGradeName = UserGradeName.Text.Replace("'", "").Trim
                    ForumUserGrade.LeastPost = CInt(LeastPost.Text.Trim)
                    ForumUserGrade.UserGradePic = UserGradePic.Text.Replace("'", "").Trim

                    ' A True result from ValviNix_AddUserGrade writes a log entry and then shows
                    ' the success page; False shows a generic failure message that names the
                    ' grade.
                    If _ForumConfig.IIxneTroData.ValviNix_AddUserGrade(ForumUserGrade) Then
                        _ForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "添加用户等级<b>" & UserGradeName.Text.Replace("'", "").Trim & "</b>", 1, _ForumConfig.ValviNixUser.UserName, .CurrentExecutionFilePath)
                        HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=添加用户等级<b>" & UserGradeName.Text.Replace("'", "").Trim & "</b>成功！")
                    Else
                        HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=发生未知错误。,添加用户等级<b>" & UserGradeName.Text.Replace("'", "").Trim & "</b>失败。")
                    End If
                End If
            End With
        End Sub
    End Class

''' <summary>
''' 添加，修改管理员
''' </summary>
    Public Class ValviNixAdmin
        Inherits Control
        Implements INamingContainer

        Private _ForumConfig As IxneTro.ValviNixCheck.ForumConfig
        Private _Template As String = "Images/ValviNix/Template/ValviNixAdmin.ascx"
        ''' <summary>
        ''' Defaults to True, the opposite of ValviNixAddForumMaster, so this form adds an
        ''' administrator unless the page sets IsAdd to False.
        ''' </summary>
        Private _IsAdd As Boolean = True
        Private AdminName, AdminPassword, FrontUser As TextBox
        Private ActionName As Literal
        Private Submit As Button

        ''' <summary>
        ''' 设置ForumConfig
        ''' </summary>
        Public WriteOnly Property ForumConfig() As IxneTro.ValviNixCheck.ForumConfig
            Set(ByVal Value As IxneTro.ValviNixCheck.ForumConfig)
                _ForumConfig = Value
            End Set
        End Property

        ''' <summary>
        ''' 设置模板位置
        ''' </summary>
        Public WriteOnly Property Template() As String
            Set(ByVal Value As String)
                _Template = Value
            End Set
        End Property

        ''' <summary>
        ''' 设置添加标识
        ''' </summary>
        Public WriteOnly Property IsAdd() As Boolean
            Set(ByVal Value As Boolean)
                _IsAdd = Value
            End Set
        End Property

        ''' <summary>
        ''' A postback looks up posted fields before the page's Load hands on the config; the
        ''' children wait for it, and the page reads their fields after Load.
        ''' </summary>
        Protected Overrides Sub EnsureChildControls()
            ' ShowAdmin, run in edit mode, reads _ForumConfig, so child creation waits until the
            ' page has supplied it.
            If Not _ForumConfig Is Nothing Then MyBase.EnsureChildControls()
        End Sub

        ''' <summary>
        ''' 创建子控件
        ''' </summary>
        Protected Overrides Sub CreateChildControls()
            Dim ctl As Control = CType(Page, UI.TemplateControl).LoadControl(_Template)
            InitializeTemplate(ctl)
            Controls.Add(ctl)
        End Sub

        Private Sub InitializeTemplate(ByVal ctl As Control)
            ActionName = CType(ctl.FindControl("ActionName"), Literal)
            AdminName = CType(ctl.FindControl("AdminName"), TextBox)
            AdminPassword = CType(ctl.FindControl("AdminPassword"), TextBox)
            FrontUser = CType(ctl.FindControl("FrontUser"), TextBox)
            Submit = CType(ctl.FindControl("Submit"), Button)

            ' Edit mode changes the caption to a password change and prefills name and front-end
            ' user from the record selected by ?AdminID=.
            If _IsAdd = False Then
                ActionName.Text = "修改管理员密码"
                Submit.Text = " 更 新 "
                ShowAdmin()
            Else
                ActionName.Text = "添加管理员"
                Submit.Text = " 添 加 "
            End If

            AddHandler Submit.Click, AddressOf Submit_Click
        End Sub

        Private Sub ShowAdmin()
            Dim HasError As Boolean
            With HttpContext.Current.Request
                HasError = False
                ' A missing or non-integer AdminID sends the user to the message page instead of
                ' showing an empty form.
                If .QueryString("AdminID") = "" Then
                    HasError = True
                Else
                    If Not _ForumConfig.ValviNixIsInteger(.QueryString("AdminID")) Then
                        HasError = True
                    End If
                End If

                If HasError Then
                    HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=请指定正确的参数。")
                Else
                    Dim ForumAdmin As Components.ValviNixAdmin = _ForumConfig.IIxneTroData.ValviNix_GetSingerAdmin(CInt(.QueryString("AdminID")))
                    ' A not-found admin is signalled by an AdminID of 0 or less rather than by
                    ' Nothing.
                    If ForumAdmin.AdminID > 0 Then
                        AdminName.Text = ForumAdmin.AdminName
                        FrontUser.Text = ForumAdmin.FrontUser
                        ' Disabled so it is shown but not edited; the update branch of
                        ' Submit_Click never reads FrontUser.
                        FrontUser.Enabled = False
                    Else
                        HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=没有找到这个管理员,请指定正确的参数。")
                    End If
                End If
            End With
        End Sub

        Private Sub Submit_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim HasError As Boolean = False
            ' One object serves both branches: add fills name, password hash and front user, while
            ' update fills ID, name and an optional hash.
            Dim ForumAdmin As Components.ValviNixAdmin = New Components.ValviNixAdmin
            With HttpContext.Current.Request
                If _IsAdd = True Then
                    ' These add-mode checks use the untrimmed Text, and all three failures
                    ' collapse into one generic message.
                    If AdminName.Text = "" Then
                        HasError = True
                    End If
                    If AdminPassword.Text = "" Then
                        HasError = True
                    End If
                    If FrontUser.Text = "" Then
                        HasError = True
                    End If

                    If HasError = True Then
                        HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=请输入完整的管理员信息。")
                    Else
                        ForumAdmin.AdminName = AdminName.Text.Replace("'", "")
                        ' HashPasswordForStoringInConfigFile returns the MD5 digest as 32
                        ' uppercase hex characters; Mid(…, 9, 16) keeps characters 9 to 24, and
                        ' LCase lowers them, giving a 16-character lowercase string.
                        ForumAdmin.AdminPassword = LCase(Mid(FormsAuthentication.HashPasswordForStoringInConfigFile(AdminPassword.Text, "md5"), 9, 16))
                        ForumAdmin.FrontUser = FrontUser.Text.Replace("'", "")

                        ' The success branch logs before the transfer because Server.Transfer ends
                        ' the request; on failure only the message page is shown.
                        If _ForumConfig.IIxneTroData.ValviNix_AddAdmin(ForumAdmin) Then
                            _ForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "添加管理员<b>" & AdminName.Text.Replace("'", "") & "</b>", 1, _ForumConfig.ValviNixUser.UserName, .CurrentExecutionFilePath)
                            HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=添加管理员<b>" & AdminName.Text.Replace("'", "") & "</b>成功！")
                        Else
                            HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=发生未知错误。,添加管理员<b>" & AdminName.Text.Replace("'", "") & "</b>失败。")
                        End If
                    End If
                Else
                    ' Update mode revalidates ?AdminID= on postback, since the record ID is not
                    ' carried in the form.
                    If .QueryString("AdminID") = "" Then
                        HasError = True
                    Else
                        If Not _ForumConfig.ValviNixIsInteger(.QueryString("AdminID")) Then
                            HasError = True
                        End If
                    End If

                    If HasError Then
                        HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=请指定正确的参数。")
                    Else
                        ForumAdmin.AdminID = CInt(.QueryString("AdminID"))
                        ForumAdmin.AdminName = AdminName.Text.Replace("'", "")
                        ' A blank password box sends an empty AdminPassword; otherwise the
                        ' password is hashed and cut exactly as in the add branch, so both
                        ' branches store the same form.
                        If AdminPassword.Text <> "" Then
                            ForumAdmin.AdminPassword = LCase(Mid(FormsAuthentication.HashPasswordForStoringInConfigFile(AdminPassword.Text, "md5"), 9, 16))
                        Else
                            ForumAdmin.AdminPassword = ""
                        End If

                        ' The name comes from the editable AdminName box with single quotes
                        ' removed, so an update can rename the administrator as well as change the
                        ' password.
                        If _ForumConfig.IIxneTroData.ValviNix_SaveAdmin(ForumAdmin) Then
                            _ForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "更新管理员<b>" & AdminName.Text.Replace("'", "") & "</b>的数据", 1, _ForumConfig.ValviNixUser.UserName, .CurrentExecutionFilePath)
                            HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=更新管理员<b>" & AdminName.Text.Replace("'", "") & "</b>的数据成功！")
                        Else
                            HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=发生未知错误。,更新管理员<b>" & AdminName.Text.Replace("'", "") & "</b>的数据失败。")
                        End If
                    End If
                End If
            End With
        End Sub
    End Class

''' <summary>
''' 显示管理员列表
''' </summary>
    Public Class ValviNixAdminList
        Inherits Control
        Implements INamingContainer

        Private _Template As String = "Images/ValviNix/Template/ValviNixAdminList.ascx"
        ''' <summary>
        ''' Defaults to "ValviNixAdminList", the Repeater ID the template is expected to use; the
        ''' ControlName setter overrides it before child creation.
        ''' </summary>
        Private _ControlName As String = "ValviNixAdminList"
        Private _DataSource As IxneTro.Components.ValviNixAdmins

        Public WriteOnly Property Template() As String
            Set(ByVal Value As String)
                _Template = Value
            End Set
        End Property

        Public WriteOnly Property ControlName() As String
            Set(ByVal Value As String)
                _ControlName = Value
            End Set
        End Property

        Public WriteOnly Property DataSource() As IxneTro.Components.ValviNixAdmins
            Set(ByVal Value As IxneTro.Components.ValviNixAdmins)
                _DataSource = Value
            End Set
        End Property

        Protected Overrides Sub CreateChildControls()
            Dim ctl As Control = _
            CType(Page, UI.TemplateControl).LoadControl(_Template)
            InitializeTemplate(ctl)
            Controls.Add(ctl)
        End Sub

        Private Sub InitializeTemplate(ByVal ctl As Control)
            ' The Repeater is bound as soon as children are created, so DataSource must already be
            ' set when CreateChildControls runs.
            Dim AdminList As Repeater = CType(ctl.FindControl(_ControlName), Repeater)

            AdminList.DataSource = _DataSource
            AdminList.DataBind()
        End Sub
    End Class
End Namespace
