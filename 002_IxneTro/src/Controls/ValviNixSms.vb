Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports IxneTro.Components
Imports IxneTro.ValviNixCheck

Namespace Controls

    ''' <summary>
    ''' Compose form for short messages. It validates recipients, title and content through ChkErr,
    ''' then sends or saves one record per comma-separated recipient.
    ''' </summary>
    Public Class ValviNixSms : Inherits Control : Implements INamingContainer

        ''' <summary>
        ''' File name of the template, appended to the skin's template folder in
        ''' CreateChildControls.
        ''' </summary>
        Private _Template As String
        Private _ControlName As String

        Private Incept As TextBox
        Private Title As TextBox
        Private Content As TextBox

        Private Submit_Send As Button
        Private Submit_Save As Button
        ''' <summary>
        ''' Friend picker inside the template. It receives this control's config and the client ID
        ''' of the recipient box.
        ''' </summary>
        Private MyValviNixFriendList As ValviNixFriendList

        Private _DataSource As Components.ValviNixSmsList

        Private _ForumConfig As ForumConfig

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

        Public WriteOnly Property ForumConfig() As ForumConfig
            Set(ByVal Value As ForumConfig)
                _ForumConfig = Value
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
        ''' Unlike the login control there is no default file name, so Template must be set.
        ''' ForumConfig must also be set, or EnsureChildControls builds nothing.
        ''' </summary>
        Protected Overrides Sub CreateChildControls()
            Dim Template As Control = CType(Page, Page).LoadControl(_ForumConfig.ValviNixSkin.Template & _Template)
            InitializeTemplate(Template)
            Me.Controls.Add(Template)
        End Sub

        Private Sub InitializeTemplate(ByVal Ctl As Control)
            Incept = CType(Ctl.FindControl("Incept"), TextBox)

            MyValviNixFriendList = CType(Ctl.FindControl("MyValviNixFriendList"), ValviNixFriendList)
            MyValviNixFriendList.ForumConfig = _ForumConfig
            ' ClientID is the rendered id of the recipient box, letting the friend list refer to
            ' it in the browser. It is read only after the box is found in the loaded template.
            MyValviNixFriendList.InsertControl = Incept.ClientID

            Title = CType(Ctl.FindControl("Title"), TextBox)
            Content = CType(Ctl.FindControl("Content"), TextBox)

            Submit_Send = CType(Ctl.FindControl("Submit_Send"), Button)
            AddHandler Submit_Send.Click, AddressOf Submit_Send_Click

            Submit_Save = CType(Ctl.FindControl("Submit_Save"), Button)
            AddHandler Submit_Save.Click, AddressOf Submit_Save_Click
        End Sub

        ''' <summary>
        ''' Sending and saving share ChkErr and the same per-recipient loop. They differ only in
        ''' IsSend and the success text.
        ''' </summary>
        Private Sub Submit_Send_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim Messages As ValviNixMessages
            Messages = ChkErr()

            ' Any validation message hides the compose form and shows the messages in the parent's
            ' message panel, and nothing is stored.
            If Messages.Count > 0 Then
                CType(Parent.FindControl("MyValviNixMessage"), ValviNixMessage).DataSource = Messages
                Parent.FindControl("MyValviNixMessage").Visible = True

                Parent.FindControl("MyValviNixSms").Visible = False
            Else
                Dim Message As Components.ValviNixMessage
                Dim ValviNixSms As Components.ValviNixSms
                Dim IncepteCount As Integer
                ' Recipients are split on commas without trimming. "alice,bob" gives two records,
                ' while "alice, bob" gives the second name as " bob".
                Dim Incepte() As String = Split(Incept.Text, ",")
                For IncepteCount = 0 To Incepte.Length - 1
                    ValviNixSms = New Components.ValviNixSms
                    ValviNixSms.Author = _ForumConfig.ValviNixUser.UserName
                    ValviNixSms.Incept = Incepte(IncepteCount)
                    ValviNixSms.SmsTitle = Title.Text
                    ValviNixSms.SmsContent = Content.Text

                    ValviNixSms.IsRead = False
                    ValviNixSms.IsSend = True
                    ValviNixSms.IsDel = False

                    ' ValviNixSendSms is called once per recipient with an identical title and
                    ' content.
                    _ForumConfig.IIxneTroData.ValviNixSendSms(ValviNixSms)
                Next

                Message = New Components.ValviNixMessage
                Message.Message = "短消息发送成功。"
                ' At this point Messages is the empty collection returned by ChkErr, so the
                ' success text is its only entry.
                Messages.Add(Message)

                CType(Parent.FindControl("MyValviNixMessage"), ValviNixMessage).DataSource = Messages
                CType(Parent.FindControl("MyValviNixMessage"), ValviNixMessage).MessageType = 1
                Parent.FindControl("MyValviNixMessage").Visible = True

                Parent.FindControl("MyValviNixSms").Visible = False

            End If
        End Sub

        Private Sub Submit_Save_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim Messages As ValviNixMessages
            Messages = ChkErr()
            If Messages.Count > 0 Then
                CType(Parent.FindControl("MyValviNixMessage"), ValviNixMessage).DataSource = Messages
                Parent.FindControl("MyValviNixMessage").Visible = True

                Parent.FindControl("MyValviNixSms").Visible = False
            Else
                Dim Message As Components.ValviNixMessage
                Dim ValviNixSms As Components.ValviNixSms
                Dim IncepteCount As Integer
                Dim Incepte() As String = Split(Incept.Text, ",")
                For IncepteCount = 0 To Incepte.Length - 1
                    ValviNixSms = New Components.ValviNixSms
                    ValviNixSms.Author = _ForumConfig.ValviNixUser.UserName
                    ValviNixSms.Incept = Incepte(IncepteCount)
                    ValviNixSms.SmsTitle = Title.Text
                    ValviNixSms.SmsContent = Content.Text

                    ValviNixSms.IsRead = False
                    ' IsSend is False here, which is the only field set differently from the send
                    ' path before the same data call.
                    ValviNixSms.IsSend = False
                    ValviNixSms.IsDel = False

                    _ForumConfig.IIxneTroData.ValviNixSendSms(ValviNixSms)
                Next

                Message = New Components.ValviNixMessage
                Message.Message = "短消息保存成功。"
                Messages.Add(Message)

                CType(Parent.FindControl("MyValviNixMessage"), ValviNixMessage).DataSource = Messages
                CType(Parent.FindControl("MyValviNixMessage"), ValviNixMessage).MessageType = 1
                Parent.FindControl("MyValviNixMessage").Visible = True

                Parent.FindControl("MyValviNixSms").Visible = False

            End If
        End Sub

        ''' <summary>
        ''' Collects every validation message rather than stopping at the first bad field, so
        ''' recipients, title and content are all checked. Callers test Count, and IsErr never
        ''' leaves this function.
        ''' </summary>
        Private Function ChkErr() As ValviNixMessages
            Dim IsErr As Boolean = False
            ChkErr = New ValviNixMessages
            Dim Message As Components.ValviNixMessage
            ' The current user's group settings arrive as a comma-separated string. Element 44 is
            ' used as the recipient limit and element 45 as the content length limit, and both
            ' must be numeric or the conversion below throws.
            Dim UserGroupSetting As String() = Split(_ForumConfig.ValviNixUser.UserGroupSetting, ",")
            If Incept.Text.Trim = "" Then
                IsErr = True
                Message = New Components.ValviNixMessage
                Message.Message = "请输入你要发送的对象。"
                ChkErr.Add(Message)
            Else

                Dim Incepte() As String = Split(Incept.Text, ",")
                ' Example: with element 44 = "5", a recipient box of "a,b,c,d,e,f" splits into 6
                ' entries, which is over the limit. The per-user checks are then skipped.
                If Incepte.Length > CType(UserGroupSetting(44), Integer) Then
                    IsErr = True
                    Message = New Components.ValviNixMessage
                    Message.Message = "你最多只能同时给" & UserGroupSetting(44) & "个用户发送短消息。"
                    ChkErr.Add(Message)
                Else
                    Dim IncepteCount As Integer
                    ' The loop stops at the first recipient that fails either check, so at most
                    ' one recipient message is added.
                    For IncepteCount = 0 To Incepte.Length - 1
                        ' A True result is reported as the named user not existing on the forum.
                        If _ForumConfig.IIxneTroData.ValviNixChkUserVoid(Incepte(IncepteCount), "", 0) Then
                            IsErr = True
                            Message = New Components.ValviNixMessage
                            Message.Message = "论坛上没有" & Incepte(IncepteCount) & "这个用户。"
                            ChkErr.Add(Message)
                            Exit For
                        End If
                        ' A False result is reported as the recipient accepting messages only from
                        ' friends, or as the sender being on the recipient's blacklist.
                        If Not _ForumConfig.IIxneTroData.ValviNixIsFriend(Incepte(IncepteCount), _ForumConfig.ValviNixUser.UserName) Then
                            IsErr = True
                            Message = New Components.ValviNixMessage
                            Message.Message = "用户" & Incepte(IncepteCount) & "设定了只有好友才能给他发送短消息或者你在他的黑名单中。"
                            ChkErr.Add(Message)
                            Exit For
                        End If
                    Next
                End If
            End If

            If Title.Text.Trim = "" Then
                IsErr = True
                Message = New Components.ValviNixMessage
                Message.Message = "短消息标题不能为空。"
                ChkErr.Add(Message)
            Else
                ' Length counts string characters, so a 50-character title passes and a
                ' 51-character title fails.
                If Title.Text.ToCharArray().Length > 50 Then
                    IsErr = True
                    Message = New Components.ValviNixMessage
                    Message.Message = "短消息标题长度不能大于50。"
                    ChkErr.Add(Message)
                End If
            End If

            If Content.Text.Trim = "" Then
                IsErr = True
                Message = New Components.ValviNixMessage
                Message.Message = "短消息内容不能为空。"
                ChkErr.Add(Message)
            Else
                ' This also counts characters, not encoded bytes, against element 45, although the
                ' message text says bytes.
                If Content.Text.ToCharArray().Length > CType(UserGroupSetting(45), Integer) Then
                    IsErr = True
                    Message = New Components.ValviNixMessage
                    Message.Message = "短消息的内容长度不能大于" & UserGroupSetting(45) & "字节。"
                    ChkErr.Add(Message)
                End If
            End If

            Return ChkErr
        End Function

    End Class

    ''' <summary>
    ''' Shows stored short messages for one folder chosen by Action, binds them to a Repeater in the
    ''' template, and deletes selected messages or every message in that folder.
    ''' </summary>
    Public Class ValviNixSmsList : Inherits Control : Implements INamingContainer

        Public Event Del_Click As EventHandler

        Private _Template As String
        Private _ControlName As String
        ''' <summary>
        ''' Passed unchanged to both delete calls and used by ShowText to pick button captions.
        ''' </summary>
        Private _Action As String

        Private _DataSource As Components.ValviNixSmsList
        Private _ForumConfig As ForumConfig

        Private Submit_Del As Button
        Private Submit_DelAll As Button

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

        Public WriteOnly Property Action() As String
            Set(ByVal Value As String)
                _Action = Value
            End Set
        End Property

        Public WriteOnly Property ForumConfig() As ForumConfig
            Set(ByVal Value As ForumConfig)
                _ForumConfig = Value
            End Set
        End Property

        Public WriteOnly Property DataSource() As Components.ValviNixSmsList
            Set(ByVal Value As Components.ValviNixSmsList)
                _DataSource = Value
            End Set
        End Property

        ''' <summary>
        ''' A postback looks up posted fields before the page's Load hands on the config; the
        ''' children wait for it, and the page reads their fields after Load.
        ''' </summary>
        Protected Overrides Sub EnsureChildControls()
            If Not _ForumConfig Is Nothing Then MyBase.EnsureChildControls()
        End Sub

        Protected Overrides Sub CreateChildControls()
            Dim Template As Control = CType(Page, Page).LoadControl(_ForumConfig.ValviNixSkin.Template & _Template)
            InitializeTemplate(Template)
            Me.Controls.Add(Template)
        End Sub

        Private Sub InitializeTemplate(ByVal Ctl As Control)
            Submit_Del = CType(Ctl.FindControl("Submit_Del"), Button)
            Submit_DelAll = CType(Ctl.FindControl("Submit_DelAll"), Button)
            ' ShowText sets the Text of both buttons, so they must be found first.
            ShowText()
            AddHandler Submit_Del.Click, AddressOf Submit_Del_Click
            AddHandler Submit_DelAll.Click, AddressOf Submit_DelAll_Click

            Dim ValviNixSmsListRepeater As Repeater
            ' ControlName is the ID of the Repeater inside the template. The list is rebound from
            ' DataSource each time children are built, including on postback.
            ValviNixSmsListRepeater = CType(Ctl.FindControl(_ControlName), Repeater)
            ValviNixSmsListRepeater.DataSource = _DataSource
            ValviNixSmsListRepeater.DataBind()
        End Sub

        Private Sub Submit_Del_Click(ByVal sender As Object, ByVal e As EventArgs)
            ' Reads the posted form fields named "ID". When several checked boxes share that name,
            ' ASP.NET joins their values with commas (for example "3,7"), and the whole string
            ' goes to the data layer. A missing field returns Nothing, which equals "" here and
            ' takes the error path.
            If HttpContext.Current.Request.Form("ID") = "" Then
                Dim Messages As New ValviNixMessages
                Dim Message As Components.ValviNixMessage

                Message = New Components.ValviNixMessage
                Message.Message = "请选择相关参数或参数有错误！"
                Messages.Add(Message)

                CType(Parent.FindControl("MyValviNixMessage"), ValviNixMessage).DataSource = Messages
                Parent.FindControl("MyValviNixMessage").Visible = True

                Parent.FindControl("MyValviNixSmsList").Visible = False
                Parent.FindControl("MyValviNixSplitPage").Visible = False
            Else
                Dim IsSuccess As Boolean
                IsSuccess = _ForumConfig.IIxneTroData.ValviNixDelSms(HttpContext.Current.Request.Form("ID"), _Action)

                ' When the delete call returns False, no message is set and the list stays
                ' visible.
                If IsSuccess Then
                    Dim IxneTroLinkList As New ValviNixMessages
                    Dim Message As New Components.ValviNixMessage
                    ' In "Recycle" the deletion is reported as permanent. Other folders say the
                    ' messages move to the recycle bin.
                    If _Action = "Recycle" Then
                        Message.Message = "删除短信息成功，删除的消息将不可恢复。"
                    Else
                        Message.Message = "删除短信息成功，删除的消息将置于您的回收站内。"
                    End If
                    IxneTroLinkList.Add(Message)
                    CType(Parent.FindControl("MyValviNixMessage"), ValviNixMessage).DataSource = IxneTroLinkList

                    Parent.FindControl("MyValviNixMessage").Visible = True
                    Parent.FindControl("MyValviNixSmsList").Visible = False
                    Parent.FindControl("MyValviNixSplitPage").Visible = False
                End If
            End If
        End Sub

        Private Sub Submit_DelAll_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim IsSuccess As Boolean

            ' Clears the folder named by _Action for the current user, passing the user name
            ' rather than any posted IDs.
            IsSuccess = _ForumConfig.IIxneTroData.ValviNixDelAllSms(_Action, _ForumConfig.ValviNixUser.UserName)

            If IsSuccess Then
                Dim IxneTroLinkList As New ValviNixMessages
                Dim Message As New Components.ValviNixMessage
                If _Action = "Recycle" Then
                    Message.Message = "删除论坛短信息成功，删除的消息将不可恢复。"
                Else
                    Message.Message = "删除短信息成功，删除的消息将置于您的回收站内。"
                End If
                IxneTroLinkList.Add(Message)
                CType(Parent.FindControl("MyValviNixMessage"), ValviNixMessage).DataSource = IxneTroLinkList
                Parent.FindControl("MyValviNixMessage").Visible = True
                Parent.FindControl("MyValviNixSmsList").Visible = False
                Parent.FindControl("MyValviNixSplitPage").Visible = False
            End If

        End Sub

        ''' <summary>
        ''' Sets both button captions for "InBox", "OutBox", "IsSend" or "Recycle". An unknown or
        ''' unset action falls back to the inbox captions.
        ''' </summary>
        Private Sub ShowText()
            Select Case _Action
                Case "InBox"
                    Submit_Del.Text = "删除收件箱"
                    Submit_DelAll.Text = "清空收件箱"
                Case "OutBox"
                    Submit_Del.Text = "删除草稿箱"
                    Submit_DelAll.Text = "清空草稿箱"
                Case "IsSend"
                    Submit_Del.Text = "删除已发送消息"
                    Submit_DelAll.Text = "清空已发送消息"
                Case "Recycle"
                    Submit_Del.Text = "删除垃圾箱"
                    Submit_DelAll.Text = "清空垃圾箱"
                Case Else
                    Submit_Del.Text = "删除收件箱"
                    Submit_DelAll.Text = "清空收件箱"
            End Select

        End Sub

    End Class


End Namespace
