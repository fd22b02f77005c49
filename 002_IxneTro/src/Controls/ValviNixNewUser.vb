Imports System
Imports System.IO
Imports System.Web
Imports System.Data
Imports System.Text
Imports System.Web.UI
Imports System.Web.Security
Imports System.Web.SessionState
Imports System.Web.UI.WebControls


Imports IxneTro.Components
Imports IxneTro.ValviNixCheck

Imports ValviNixMail

Namespace Controls

''' <summary>
''' Composite control for new-user sign-up: it loads a skin template and binds its inputs. On
''' postback it validates the posted form, creates the account through the data layer, and can send
''' a registration mail and a welcome message. It reports every outcome through the sibling
''' "MyValviNixMessage" control found on Parent, so it needs that control placed beside it.
''' </summary>
<ParseChildren(True)> Public Class ValviNixNewUser
    Inherits Control
    Implements INamingContainer

    ''' <summary>
    ''' Declared as Object because the template may supply either an ImageButton or a Button under
    ''' this ID; InitializeTemplate picks the concrete type and casts before wiring the click.
    ''' </summary>
    Dim Submit_Reg As Object
    Dim RegText As Literal
    Dim UserPassword, UserChkPassword As WebControls.TextBox
    Dim IsGoToAdv As CheckBox
    ''' <summary>
    ''' When empty or unset, CreateChildControls builds the default path from the skin's template
    ''' folder.
    ''' </summary>
    Dim _Template As String
    ''' <summary>
    ''' Must be assigned before children are built, since every method here reads settings and data
    ''' access through it.
    ''' </summary>
    Dim _ForumConfig As ForumConfig

    Public Sub New()
       
    End Sub

    Public WriteOnly Property Template() As String
        Set(ByVal Value As String)
            _Template = Value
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

    Protected Overrides Sub CreateChildControls()
        ' In VB an unset string compares equal to "", so both an untouched and a blank Template
        ' fall back to the skin path plus "ValviNixUserReg.ascx".
        If _Template = "" Then _Template = _ForumConfig.ValviNixSkin.Template & "ValviNixUserReg.ascx"
        Dim ctlHtml As Control = CType(Page, TemplateControl).LoadControl(_Template)
        ' On every postback the form itself is hidden, leaving only the message control visible.
        ' The template is still loaded and added, so the posted fields and the submit button's
        ' Click still reach this control.
        If Not Page.IsPostBack Then
            ' When setting 5 is 0, registration is closed: the message control shows a notice with
            ' a mailto link to the address in Default_Info(5), and the form stays hidden.
            If CType(_ForumConfig.CIxneTro.Default_Setting(5), Integer) = 0 Then
                Dim ValviNixMessages As New ValviNixMessages
                Dim ValviNixMessage As New Components.ValviNixMessage
                ValviNixMessage.Message = "本论坛不允许新用户注册，请<a href=""mailto:" & _ForumConfig.CIxneTro.Default_Info(5) & """>联系管理员</a>。"
                ValviNixMessages.Add(ValviNixMessage)
                CType(Parent.FindControl("MyValviNixMessage"), ValviNixMessage).DataSource = ValviNixMessages
                Parent.FindControl("MyValviNixMessage").Visible = True
                ctlHtml.Visible = False
            End If
        Else
            ctlHtml.Visible = False
        End If
        ' Client function that hides the element TabAgree and shows TabReg, so the template can
        ' switch from the agreement text to the form without a round trip. The script is keyed by
        ' this control's ID, so registering it twice on one page emits it once.
        Dim str As String = "<Script Language=""JavaScript"">" & Chr(10) & "<!--Design By www.IxneTro.Com" & Chr(10) & _
        "function ShowRegTable(){" & Chr(10) & _
        "TabAgree.style.display=""none"";" & Chr(10) & _
        "TabReg.style.display="""";" & Chr(10) & _
        "}" & Chr(10) & _
        "//-->" & Chr(10) & _
        "</Script>"
        Page.RegisterClientScriptBlock(ID, str)
        ' Binding happens before the template joins Controls, so the field references and Click
        ' handler exist when postback events are raised.
        InitializeTemplate(ctlHtml)

        Me.Controls.Add(ctlHtml)
    End Sub


    Private Sub InitializeTemplate(ByVal Ctl As Control)
       
        UserPassword = CType(Ctl.FindControl("UserPassword"), WebControls.TextBox)
        UserChkPassword = CType(Ctl.FindControl("UserChkPassword"), WebControls.TextBox)
        IsGoToAdv = CType(Ctl.FindControl("IsGoToAdv"), CheckBox)
        ' The submit control's runtime type name, compared case-insensitively, decides whether it
        ' is cast as an ImageButton or a Button.
        If CType(Ctl.FindControl("Submit_Reg"), Object).GetType.ToString.ToLower = "System.Web.UI.WebControls.ImageButton".ToLower Then
            Submit_Reg = CType(Ctl.FindControl("Submit_Reg"), ImageButton)
        Else
            Submit_Reg = CType(Ctl.FindControl("Submit_Reg"), WebControls.Button)
        End If
        ' Handlers are attached only on postback, the only request where a click can be raised.
        ' The two handlers differ only in their event-args type, and both call SaveReg.
        If Page.IsPostBack Then
            If Submit_Reg.GetType.ToString.ToLower = "System.Web.UI.WebControls.ImageButton".ToLower Then
                AddHandler CType(Submit_Reg, WebControls.ImageButton).Click, AddressOf Submit_Reg_Click
            Else
                AddHandler CType(Submit_Reg, WebControls.Button).Click, AddressOf Submit_Reg_Button_Click
            End If
        Else
            ' First view only: the agreement text comes from the "text" column of the first row in
            ' the "regtext" table of Xml/RegText.xml, with {$ForumName$} replaced by
            ' Default_Info(0).
            RegText = CType(Ctl.FindControl("RegText"), Literal)
            Dim XmlObj As New DataSet
            XmlObj.ReadXml(HttpContext.Current.Server.MapPath("Xml/RegText.xml"))
            Dim ModuleStr As String = CType(XmlObj.Tables("regtext").Rows(0).Item("text"), String)
            RegText.Text = ModuleStr.Replace("{$ForumName$}", _ForumConfig.CIxneTro.Default_Info(0))
            XmlObj.Clear()
            XmlObj.Dispose()
            ' When setting 10 is 1 the server makes the password, so both password boxes become
            ' disabled plain-text fields showing a notice instead of masked inputs.
            If CType(_ForumConfig.CIxneTro.Default_Setting(10), Integer) = 1 Then
                UserPassword.Text = "Email通知密码"
                UserPassword.TextMode = TextBoxMode.SingleLine
                UserPassword.Enabled = False
                UserChkPassword.Text = "Email通知密码"
                UserChkPassword.TextMode = TextBoxMode.SingleLine
                UserChkPassword.Enabled = False
            End If
        End If


    End Sub

    Sub Submit_Reg_Button_Click(ByVal sender As Object, ByVal e As EventArgs)
        SaveReg()
    End Sub

    Sub Submit_Reg_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs)
        SaveReg()
    End Sub

    ''' <summary>
    ''' Validation runs in stages, each ending in GoTo GotoBottom on failure: the interval check
    ''' alone, then all field checks together so the user sees every problem at once, then the
    ''' duplicate check, then the insert. Only after a successful insert come the cookie, mail,
    ''' welcome message and redirect.
    ''' </summary>
    Private Sub SaveReg()
        Dim UserPasswd, UserAnswer As String
        Dim ValviNixMessages As New ValviNixMessages
        Dim ValviNixMessage As New Components.ValviNixMessage
        Dim IsErr As Boolean = False
        ' The interval check runs when the session holds RegTime or setting 8 is positive.
        ' Example: with setting 8 = 30 and RegTime 10 seconds ago, DateDiff gives 10 < 30, so the
        ' request is refused.
        If Not IsNothing(Page.Session.Item("RegTime")) Or CType(_ForumConfig.CIxneTro.Default_Setting(8), Integer) > 0 Then
            If DateDiff("s", HttpContext.Current.Session.Item("RegTime"), Now) < CType(_ForumConfig.CIxneTro.Default_Setting(8), Integer) Then
                IsErr = True
                ValviNixMessage = New Components.ValviNixMessage
                ValviNixMessage.Message = "本论坛限制每次注册距离时间为" & _ForumConfig.CIxneTro.Default_Setting(8) & "秒，请稍后注册。"
                ValviNixMessages.Add(ValviNixMessage)
            End If
        End If
        If IsErr Then
            CType(Parent.FindControl("MyValviNixMessage"), ValviNixMessage).DataSource = ValviNixMessages
            Parent.FindControl("MyValviNixMessage").Visible = True
            GoTo GotoBottom
        End If


        ' Length is counted in characters, with both bounds inclusive. With settings 6 = 3 and 7 =
        ' 12, a 3-character name passes and a 13-character one fails; a blank or whitespace-only
        ' name also fails.
        If HttpContext.Current.Request.Form.Item("UserName").Trim = "" Or HttpContext.Current.Request.Form.Item("UserName").ToCharArray.Length < CType(_ForumConfig.CIxneTro.Default_Setting(6), Integer) Or HttpContext.Current.Request.Form.Item("UserName").ToCharArray.Length > CType(_ForumConfig.CIxneTro.Default_Setting(7), Integer) Then
            IsErr = True
            ValviNixMessage = New Components.ValviNixMessage
            ValviNixMessage.Message = "请输入您的用户名(长度不能大于" & _ForumConfig.CIxneTro.Default_Setting(7) & "小于" & _ForumConfig.CIxneTro.Default_Setting(6) & ")。"
            ValviNixMessages.Add(ValviNixMessage)
        End If

        ' Any one of these characters (equals, percent, spaces, question mark, ampersand,
        ' semicolon, comma, quotes, tab, dollar) rejects the name. The banned-word list below is
        ' checked only when none of them is present.
        If HttpContext.Current.Request.Form.Item("UserName").IndexOf("=") >= 0 Or HttpContext.Current.Request.Form.Item("UserName").IndexOf("%") >= 0 Or HttpContext.Current.Request.Form.Item("UserName").IndexOf(Chr(32)) >= 0 Or HttpContext.Current.Request.Form.Item("UserName").IndexOf("?") >= 0 Or HttpContext.Current.Request.Form.Item("UserName").IndexOf("&") >= 0 Or HttpContext.Current.Request.Form.Item("UserName").IndexOf(";") >= 0 Or HttpContext.Current.Request.Form.Item("UserName").IndexOf(",") >= 0 Or HttpContext.Current.Request.Form.Item("UserName").IndexOf("'") >= 0 Or HttpContext.Current.Request.Form.Item("UserName").IndexOf(Chr(34)) >= 0 Or HttpContext.Current.Request.Form.Item("UserName").IndexOf(Chr(9)) >= 0 Or HttpContext.Current.Request.Form.Item("UserName").IndexOf(" ") >= 0 Or HttpContext.Current.Request.Form.Item("UserName").IndexOf("$") >= 0 Then
            IsErr = True
            ValviNixMessage = New Components.ValviNixMessage
            ValviNixMessage.Message = "用户名中含有非法字符。"
            ValviNixMessages.Add(ValviNixMessage)
        Else
            ' Default_RegWords is split on "|", and empty pieces such as the one in "a||b" are
            ' skipped. The first banned substring found adds one message and stops the loop; for
            ' example, the list "admin|root" rejects "myadmin".
            Dim UserRegWords() As String = _ForumConfig.CIxneTro.Default_RegWords.Split(Chr(124))
            Dim I As Integer
            For I = 0 To UBound(UserRegWords)
                If UserRegWords(I) <> "" AndAlso HttpContext.Current.Request.Form.Item("UserName").IndexOf(UserRegWords(I)) >= 0 Then
                    IsErr = True
                    ValviNixMessage = New Components.ValviNixMessage
                    ValviNixMessage.Message = "您输入的用户名包含系统禁止注册字符。"
                    ValviNixMessages.Add(ValviNixMessage)
                    Exit For
                End If
            Next

        End If
        ' Setting 10 = 1 ignores typed passwords and builds an 8-digit random one.
        If CType(_ForumConfig.CIxneTro.Default_Setting(10), Integer) = 1 Then
            Dim PassStr As String
            Dim NewPassWord As String = ""
            Dim RandomByte(0) As Byte
            Dim Rng As New System.Security.Cryptography.RNGCryptoServiceProvider
            Do Until Len(NewPassWord) >= 8
                Rng.GetBytes(RandomByte)
                ' Bytes 250 to 255 are dropped, so each digit keeps 25 of the 250 accepted byte
                ' values. Byte 137 gives 137 Mod 10 = 7 and Chr(48 + 7) = "7", while byte 252 is
                ' skipped and redrawn.
                If RandomByte(0) < 250 Then
                    PassStr = Chr(48 + RandomByte(0) Mod 10)
                    NewPassWord = NewPassWord & PassStr
                End If
            Loop
            ' The MD5 hex string is 32 characters; Mid(…, 9, 16) keeps characters 9 to 24 and
            ' LCase lowercases them. For example, "0123456789ABCDEF0123456789ABCDEF" becomes
            ' "89abcdef01234567". Typed passwords and answers use the same 16-character form.
            UserPasswd = LCase(Mid(System.Web.Security.FormsAuthentication.HashPasswordForStoringInConfigFile(NewPassWord, "md5"), 9, 16))
            ' Writing the plain password back to the box lets the registration mail put it into
            ' {$UserPassword$}.
            UserPassword.Text = NewPassWord
        Else
            ' Typed passwords must be 6 to 14 characters. Each box is checked separately, and the
            ' mismatch check below can add a third message.
            If UserPassword.Text.Trim = "" Or UserPassword.Text.ToCharArray.Length > 14 Or UserPassword.Text.ToCharArray.Length < 6 Then
                IsErr = True
                ValviNixMessage = New Components.ValviNixMessage
                ValviNixMessage.Message = "请输入您的密码(长度不能大于14小于6)。"
                ValviNixMessages.Add(ValviNixMessage)
            End If
            If UserChkPassword.Text.Trim = "" Or UserChkPassword.Text.ToCharArray.Length > 14 Or UserChkPassword.Text.ToCharArray.Length < 6 Then
                IsErr = True
                ValviNixMessage = New Components.ValviNixMessage
                ValviNixMessage.Message = "请输入您的确认密码(长度不能大于14小于6)。"
                ValviNixMessages.Add(ValviNixMessage)
            End If
            If UserPassword.Text <> UserChkPassword.Text Then
                IsErr = True
                ValviNixMessage = New Components.ValviNixMessage
                ValviNixMessage.Message = "你的密码和确认密码不相同。"
                ValviNixMessages.Add(ValviNixMessage)
            Else
                ' The hash is taken only when both boxes match, so UserPasswd stays unset on a
                ' mismatch; that case also sets IsErr and stops before the insert.
                UserPasswd = LCase(Mid(System.Web.Security.FormsAuthentication.HashPasswordForStoringInConfigFile(UserChkPassword.Text, "md5"), 9, 16))
            End If
        End If
        ' Question and answer each need 3 to 14 characters; the answer is stored only in the same
        ' truncated-hash form as the password.
        If HttpContext.Current.Request.Form.Item("UserQuestion").Trim = "" Or HttpContext.Current.Request.Form.Item("UserQuestion").ToCharArray.Length > 14 Or HttpContext.Current.Request.Form.Item("UserQuestion").ToCharArray.Length < 3 Then
            IsErr = True
            ValviNixMessage = New Components.ValviNixMessage
            ValviNixMessage.Message = "请输入密码提示问题(长度不能大于14小于3)。"
            ValviNixMessages.Add(ValviNixMessage)
        End If
        If HttpContext.Current.Request.Form.Item("UserAnswer").Trim = "" Or HttpContext.Current.Request.Form.Item("UserAnswer").ToCharArray.Length > 14 Or HttpContext.Current.Request.Form.Item("UserAnswer").ToCharArray.Length < 3 Then
            IsErr = True
            ValviNixMessage = New Components.ValviNixMessage
            ValviNixMessage.Message = "请输入密码提示问题答案(长度不能大于14小于3)。"
            ValviNixMessages.Add(ValviNixMessage)
        Else
            UserAnswer = LCase(Mid(System.Web.Security.FormsAuthentication.HashPasswordForStoringInConfigFile(HttpContext.Current.Request.Form.Item("UserAnswer"), "md5"), 9, 16))
        End If
        ' Banned e-mail fragments from setting 17 are checked only after the address is non-blank
        ' and passes ValviNixChkEmail. Matching is by substring, so a fragment "example" rejects
        ' any address containing it.
        If HttpContext.Current.Request.Form.Item("UserEmail").Trim = "" Or Not _ForumConfig.ValviNixChkEmail(HttpContext.Current.Request.Form.Item("UserEmail")) Then
            IsErr = True
            ValviNixMessage = New Components.ValviNixMessage
            ValviNixMessage.Message = "请输入有效的Email地址。"
            ValviNixMessages.Add(ValviNixMessage)
        Else
            If _ForumConfig.CIxneTro.Default_Setting(17) <> "" Then
                Dim UserEmailWord() As String = _ForumConfig.CIxneTro.Default_Setting(17).Split(Chr(124))
                Dim J As Integer
                For J = 0 To UBound(UserEmailWord)
                    If UserEmailWord(J) <> "" AndAlso HttpContext.Current.Request.Form.Item("UserEmail").IndexOf(UserEmailWord(J)) >= 0 Then
                        IsErr = True
                        ValviNixMessage = New Components.ValviNixMessage
                        ValviNixMessage.Message = "您填写的Email地址含有系统禁止字符。"
                        ValviNixMessages.Add(ValviNixMessage)
                        Exit For
                    End If
                Next
            End If
        End If
        ' All field-check messages collected above are shown together here.
        If IsErr Then
            CType(Parent.FindControl("MyValviNixMessage"), ValviNixMessage).DataSource = ValviNixMessages
            Parent.FindControl("MyValviNixMessage").Visible = True
            GoTo GotoBottom
        End If

        ' Setting 9 is passed to ValviNixChkUserVoid as a Byte; a False result means the name or
        ' address is already taken.
        If Not _ForumConfig.IIxneTroData.ValviNixChkUserVoid(HttpContext.Current.Request.Form.Item("UserName"), HttpContext.Current.Request.Form.Item("UserEmail"), CType(_ForumConfig.CIxneTro.Default_Setting(9), Byte)) Then
            ValviNixMessage = New Components.ValviNixMessage
            ValviNixMessage.Message = "您填写的用户名或者Email地址已经被注册。"
            ValviNixMessages.Add(ValviNixMessage)
            CType(Parent.FindControl("MyValviNixMessage"), ValviNixMessage).DataSource = ValviNixMessages
            Parent.FindControl("MyValviNixMessage").Visible = True
            GoTo GotoBottom
        End If

        Dim ValviNixUser As New ValviNixUser
        ValviNixUser.UserName = HttpContext.Current.Request.Form.Item("UserName")
        ValviNixUser.UserPassword = UserPasswd
        ValviNixUser.UserSex = CType(HttpContext.Current.Request.Form.Item("UserSex"), Byte)
        ' Apostrophes are removed from the question before storing; the name has already been
        ' rejected above if it held one.
        ValviNixUser.UserQuestion = HttpContext.Current.Request.Form.Item("UserQuestion").Replace("'", "")
        ValviNixUser.UserAnswer = UserAnswer
        ValviNixUser.UserEmail = HttpContext.Current.Request.Form.Item("UserEmail")
        ' With setting 11 = 1, the new account is created with UserIsLocked = 3.
        If CType(_ForumConfig.CIxneTro.Default_Setting(11), Byte) = 1 Then ValviNixUser.UserIsLocked = 3
        ValviNixUser.UserFace = HttpContext.Current.Request.Form.Item("UserFace")
        ' Face size, starting money and experience come from settings, not the form; CType to Byte
        ' throws for values outside 0 to 255.
        ValviNixUser.FaceWidth = CType(_ForumConfig.CIxneTro.Default_Setting(23), Byte)
        ValviNixUser.FaceHeight = CType(_ForumConfig.CIxneTro.Default_Setting(24), Byte)
        ValviNixUser.UserMoney = CType(_ForumConfig.CIxneTro.Default_UserSetting(0), Integer)
        ValviNixUser.UserExperience = CType(_ForumConfig.CIxneTro.Default_UserSetting(1), Integer)
        ' ValviNixNewUser returns the new ID. Zero or a negative value means failure, which is
        ' reported without further steps.
        Dim UserID As Integer = _ForumConfig.IIxneTroData.ValviNixNewUser(ValviNixUser)
        If UserID <= 0 Then
            ValviNixMessage = New Components.ValviNixMessage
            ValviNixMessage.Message = "系统发生未知错误，注册失败。"
            ValviNixMessages.Add(ValviNixMessage)
            CType(Parent.FindControl("MyValviNixMessage"), ValviNixMessage).DataSource = ValviNixMessages
            Parent.FindControl("MyValviNixMessage").Visible = True
            GoTo GotoBottom
        End If
        ValviNixUser.UserID = UserID
        ' In generated-password mode, no cookie is written and the user gets the pending-approval
        ' notice. Otherwise the user is signed in at once by a one-day cookie carrying group ID 4
        ' and hidden flag 2.
        If CType(_ForumConfig.CIxneTro.Default_Setting(10), Integer) = 1 Then
            ValviNixMessage = New Components.ValviNixMessage
            ValviNixMessage.Message = "你已经成功注册为本论坛用户，但还需要管理员的认证，请在管理员认证后登陆。"
            ValviNixMessages.Add(ValviNixMessage)
        Else
            ValviNixMessage = New Components.ValviNixMessage
            ValviNixMessage.Message = "你已经成功注册为本论坛用户。"
            ValviNixMessages.Add(ValviNixMessage)
            ValviNixUser.UserCookies = 1
            ValviNixUser.UserHidden = 2
            ValviNixUser.UserGroupID = 4
            ValviNixUser.UserGroup = "正式用户"
            WriteCookies(ValviNixUser)
        End If
        Dim SendMailResult As String
        ' Setting 18 = 1 sends an HTML mail built from the first row of "mailtext" in
        ' Xml/RegMailBody.xml. Its outcome is added as one more message either way.
        If CType(_ForumConfig.CIxneTro.Default_Setting(18), Integer) = 1 Then
            Dim XmlObj As New DataSet
            XmlObj.ReadXml(HttpContext.Current.Server.MapPath("Xml/RegMailBody.xml"))
            Dim ModuleStr As String = CType(XmlObj.Tables("mailtext").Rows(0).Item("text"), String)
            XmlObj.Clear()
            XmlObj.Dispose()
            ModuleStr = ModuleStr.Replace("{$UserName$}", ValviNixUser.UserName)
            ModuleStr = ModuleStr.Replace("{$UserPassword$}", UserPassword.Text)
            ModuleStr = ModuleStr.Replace("{$Copyright$}", _ForumConfig.CIxneTro.Default_Copyright)
            ModuleStr = ModuleStr.Replace("{$Version$}", "Power By：<a href=""http://www.ixnetro.com/ValviNixNewVer.aspx"">IxneTro Version 3.0.0</a>")
            Dim ValviNixMail As New ValviNixMail.ValviNixMail
            ' The SMTP host, login and sender address come from Default_Info 6, 7, 8 and 5, and
            ' the sender name from Default_Info(0).
            ValviNixMail.MailDomain = _ForumConfig.CIxneTro.Default_Info(6)
            ValviNixMail.MailServerUserName = _ForumConfig.CIxneTro.Default_Info(7)
            ValviNixMail.MailServerPassWord = _ForumConfig.CIxneTro.Default_Info(8)
            ValviNixMail.From = _ForumConfig.CIxneTro.Default_Info(5)
            ValviNixMail.FromName = _ForumConfig.CIxneTro.Default_Info(0)
            ValviNixMail.ReceiveName = ValviNixUser.UserName
            ValviNixMail.AddReceiveName(ValviNixUser.UserEmail)
            ValviNixMail.IsHtml = True
            ValviNixMail.Subject = "您在" & _ForumConfig.CIxneTro.Default_Info(0) & "的注册资料"
            ValviNixMail.Body = ModuleStr
            If ValviNixMail.Send Then
                If CType(_ForumConfig.CIxneTro.Default_Setting(10), Integer) = 1 Then
                    SendMailResult = "您的注册信息和密码已经发往您的邮箱，请使用系统给您的密码登陆。"
                Else
                    SendMailResult = "您的注册信息已经发往您的邮箱，请注意查收。"
                End If
            Else
                SendMailResult = "由于系统错误，给您发送的注册资料未成功。"
            End If
        Else
            SendMailResult = "系统未开启邮件功能，请记住您的注册信息。"
        End If
        ValviNixMessage = New Components.ValviNixMessage
        ValviNixMessage.Message = SendMailResult
        ValviNixMessages.Add(ValviNixMessage)
        ' Setting 12 = 1 stores an unread site message for the new user, addressed by user name
        ' and built from Xml/SmsBody.xml with {$Sender$} filled in.
        If CType(_ForumConfig.CIxneTro.Default_Setting(12), Integer) = 1 Then
            Dim XmlObj As New DataSet
            XmlObj.ReadXml(HttpContext.Current.Server.MapPath("Xml/SmsBody.xml"))
            Dim ModuleStr As String = CType(XmlObj.Tables("smstext").Rows(0).Item("text"), String)
            XmlObj.Clear()
            XmlObj.Dispose()
            ModuleStr = ModuleStr.Replace("{$Sender$}", _ForumConfig.CIxneTro.Default_Info(0))
            Dim ValviNixSms As New Components.ValviNixSms
            ValviNixSms.Author = _ForumConfig.CIxneTro.Default_Info(0)
            ValviNixSms.Incept = ValviNixUser.UserName
            ValviNixSms.SmsTitle = _ForumConfig.CIxneTro.Default_Info(0) & "欢迎您的到来"
            ValviNixSms.SmsContent = ModuleStr
            ValviNixSms.IsRead = False
            ValviNixSms.IsSend = True
            _ForumConfig.IIxneTroData.ValviNixSendSms(ValviNixSms)
        End If
        ValviNixMessage = New Components.ValviNixMessage
        ValviNixMessage.Message = "<a href=""IxneTro.aspx"">进入论坛讨论区</a>"
        ValviNixMessages.Add(ValviNixMessage)
        CType(Parent.FindControl("MyValviNixMessage"), ValviNixMessage).DataSource = ValviNixMessages
        ' MessageType is set to 1 only on this success path; every failure path leaves it
        ' untouched.
        CType(Parent.FindControl("MyValviNixMessage"), ValviNixMessage).MessageType = 1
        Parent.FindControl("MyValviNixMessage").Visible = True
        ' A meta refresh written to the response sends the browser on after two seconds. It goes
        ' to the profile page only when IsGoToAdv is checked and the password was typed; otherwise
        ' it goes back to IxneTro.aspx.
        If IsGoToAdv.Checked Then
            If CType(_ForumConfig.CIxneTro.Default_Setting(10), Integer) = 1 Then
                HttpContext.Current.Response.Write("<meta HTTP-EQUIV=REFRESH CONTENT='2; URL=IxneTro.aspx'>")
            Else
                HttpContext.Current.Response.Write("<meta HTTP-EQUIV=REFRESH CONTENT='2; URL=ValviNixUserModify.aspx'>")
            End If
        Else
            HttpContext.Current.Response.Write("<meta HTTP-EQUIV=REFRESH CONTENT='2; URL=IxneTro.aspx'>")
        End If
GotoBottom:
    End Sub

    ''' <summary>
    ''' Builds the "IxneTro" cookie that signs the user in. UserCookies values 1, 2 and 3 set
    ''' lifetimes of a day, a month and a year, while 0 or any other value leaves Expires unset, so
    ''' the browser drops the cookie at session end.
    ''' </summary>
    Private Sub WriteCookies(ByVal ValviNixUser As ValviNixUser)
        Dim objcookie As New HttpCookie("IxneTro")
        Select Case ValviNixUser.UserCookies
            Case 0
                objcookie.Values("UserCookies") = 0
            Case 1
                objcookie.Values("UserCookies") = 1
                objcookie.Expires = DateTime.Now.AddDays(1)
            Case 2
                objcookie.Values("UserCookies") = 2
                objcookie.Expires = DateTime.Now.AddMonths(1)
            Case 3
                objcookie.Values("UserCookies") = 3
                objcookie.Expires = DateTime.Now.AddYears(1)
            Case Else
                objcookie.Values("UserCookies") = 0
        End Select
        ' The path comes from Default_Cookies, so the cookie is sent only under that path. The
        ' stored password is the truncated hash from SaveReg, not the plain text.
        objcookie.Path = _ForumConfig.CIxneTro.Default_Cookies
        objcookie.Values("ValviNixUserName") = ValviNixUser.UserName
        objcookie.Values("ValviNixUserPassword") = ValviNixUser.UserPassword
        objcookie.Values("ValviNixUserGroup") = ValviNixUser.UserGroup
        objcookie.Values("ValviNixUserHidden") = ValviNixUser.UserHidden
        objcookie.Values("ValviNixUserID") = ValviNixUser.UserID
        HttpContext.Current.Response.Cookies.Add(objcookie)
    End Sub


End Class

End Namespace
