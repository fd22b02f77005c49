Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports IxneTro.Components
Imports IxneTro.ValviNixCheck
Imports System.Web.Security

Namespace Controls

    <ParseChildren(True)> Public Class ValviNixLogin : Inherits Control : Implements INamingContainer

        ''' <summary>
        ''' The five fields below are filled by InitializeTemplate from controls in the loaded
        ''' template, so the template must contain controls with these IDs and types.
        ''' </summary>
        Private UserName As TextBox
        Private UserPassword As TextBox
        Private Submit_Login As Button
        Private CookieDate As RadioButtonList
        Private UserHidden As RadioButtonList

        ''' <summary>
        ''' Quick-login templates use drop-down lists under the same IDs "CookieDate" and
        ''' "UserHidden". Only one pair of these fields is set, chosen by _IsQuickLogin.
        ''' </summary>
        Private QCookieDate As DropDownList
        Private QUserHidden As DropDownList

        ''' <summary>
        ''' Chooses the default template file, which control fields are filled, and which page
        ''' panels are hidden, so it must be set before child controls are built.
        ''' </summary>
        Private _IsQuickLogin As Boolean = False
        Private _Template As String

        ''' <summary>
        ''' Supplies the skin path, the default settings and data access. Until it is set,
        ''' EnsureChildControls builds nothing.
        ''' </summary>
        Private _ForumConfig As ForumConfig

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


        Public WriteOnly Property IsQuickLogin() As Boolean
            Set(ByVal Value As Boolean)
                _IsQuickLogin = Value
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
            ' An unset template (Nothing compares equal to "" in VB) falls back to the skin folder
            ' plus a fixed file name. For example, a skin path of "Skins/Default/" gives
            ' "Skins/Default/ValviNixLogin.ascx".
            If _Template = "" Then
                If _IsQuickLogin Then
                    _Template = _ForumConfig.ValviNixSkin.Template & "ValviNixQuickLogin.ascx"
                Else
                    _Template = _ForumConfig.ValviNixSkin.Template & "ValviNixLogin.ascx"
                End If
            End If

            ' LoadControl reads the .ascx at the resulting path. The lookups in InitializeTemplate
            ' run on this instance before it is added to Controls.
            Dim Template As Control = CType(Page, Page).LoadControl(_Template)

            InitializeTemplate(Template)
            Me.Controls.Add(Template)

            ' On a postback the template is still built, so its posted values and the Click wiring
            ' are available. It is hidden so the response shows the message panel instead of the
            ' form.
            If Page.IsPostBack Then
                Template.Visible = False
            End If

        End Sub

        Private Sub InitializeTemplate(ByVal Ctl As Control)
            UserName = CType(Ctl.FindControl("UserName"), TextBox)
            UserPassword = CType(Ctl.FindControl("UserPassword"), TextBox)
            Submit_Login = CType(Ctl.FindControl("Submit_Login"), Button)
            If _IsQuickLogin = True Then
                QCookieDate = CType(Ctl.FindControl("CookieDate"), DropDownList)
                QUserHidden = CType(Ctl.FindControl("UserHidden"), DropDownList)
            Else
                CookieDate = CType(Ctl.FindControl("CookieDate"), RadioButtonList)
                UserHidden = CType(Ctl.FindControl("UserHidden"), RadioButtonList)
            End If
            ' The handler is attached each time children are created. The button raises Click
            ' during postback event handling only if this wiring exists by then.
            AddHandler Submit_Login.Click, AddressOf Submit_Login_Click
        End Sub

        ''' <summary>
        ''' Validates both fields first and returns early with all collected messages. Otherwise it
        ''' attempts the login and shows either a success message with a redirect or a failure
        ''' message.
        ''' </summary>
        Public Sub Submit_Login_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim Messages As New ValviNixMessages
            Dim Messagein As Components.ValviNixMessage
            Dim IsErr As Boolean = False
            If UserName.Text = "" Then
                IsErr = True
                Messagein = New Components.ValviNixMessage
                Messagein.Message = "请输入用户名。"
                Messages.Add(Messagein)
            End If
            If UserPassword.Text = "" Then
                IsErr = True
                Messagein = New Components.ValviNixMessage
                Messagein.Message = "请输入用户密码。"
                Messages.Add(Messagein)
            End If

            ' In quick-login mode the other page panels are hidden so the message panel shows
            ' alone. These IDs are looked up on the Page, not inside this control.
            If IsErr Then
                If _IsQuickLogin Then
                    Page.FindControl("MyValviNixNewInfo").Visible = False
                    Page.FindControl("MyForumGroupsList").Visible = False
                    Page.FindControl("MyValviNixLink").Visible = False
                    Page.FindControl("MyValviNixControls").Visible = False
                End If

                CType(Page.FindControl("MyValviNixMessage"), ValviNixMessage).DataSource = Messages

                Page.FindControl("MyValviNixMessage").Visible = True
                Exit Sub
            End If

            Dim ValviNixUser As New ValviNixUser
            Dim ValviNixUserID As Integer
            ' Single quotes are removed and the password is hashed with MD5 to a 32-character hex
            ' string. Characters 9 through 24 are kept and lower-cased, so the value compared and
            ' stored is 16 hex characters.
            Dim ValviNixUserPassword As String = LCase(Mid(FormsAuthentication.HashPasswordForStoringInConfigFile(UserPassword.Text.Replace("'", ""), "md5"), 9, 16))
            ValviNixUser.UserName = UserName.Text.Replace("'", "")
            ValviNixUser.UserPassword = ValviNixUserPassword
            ' Elements 6 and 7 of the default user settings are converted to Integer. A
            ' non-numeric entry there throws here.
            ValviNixUser.UserMoney = CType(_ForumConfig.CIxneTro.Default_UserSetting(6), Integer)
            ValviNixUser.UserExperience = CType(_ForumConfig.CIxneTro.Default_UserSetting(7), Integer)
            If _IsQuickLogin Then
                ' The selected option values are converted to Integer. A list with no selected
                ' item, or a non-numeric value, throws.
                ValviNixUser.UserCookies = CType(QCookieDate.SelectedItem.Value, Integer)
                ValviNixUser.UserHidden = CType(QUserHidden.SelectedItem.Value, Integer)
            Else
                ValviNixUser.UserCookies = CType(CookieDate.SelectedItem.Value, Integer)
                ValviNixUser.UserHidden = CType(UserHidden.SelectedItem.Value, Integer)
            End If

            ' A positive return is treated as the logged-in user's ID. Zero or below takes the
            ' failure branch.
            ValviNixUserID = _ForumConfig.IIxneTroData.ValviNixUserLogin(ValviNixUser, 0)

            If ValviNixUserID > 0 Then
                ' The object returned here replaces the one built above. The form choices and
                ' default values are therefore copied onto it again before WriteCookies reads
                ' them.
                ValviNixUser = _ForumConfig.IIxneTroData.ValviNixGetUser(ValviNixUserID, UserName.Text, ValviNixUserPassword, _
                                    ValviNixUser.UserHidden, 0, CType(_ForumConfig.CIxneTro.Default_Setting(37), Integer), True)
                If _IsQuickLogin Then
                    ValviNixUser.UserCookies = CType(QCookieDate.SelectedItem.Value, Integer)
                    ValviNixUser.UserHidden = CType(QUserHidden.SelectedItem.Value, Integer)
                Else
                    ValviNixUser.UserCookies = CType(CookieDate.SelectedItem.Value, Integer)
                    ValviNixUser.UserHidden = CType(UserHidden.SelectedItem.Value, Integer)
                End If
                ValviNixUser.UserMoney = CType(_ForumConfig.CIxneTro.Default_UserSetting(6), Integer)
                ValviNixUser.UserExperience = CType(_ForumConfig.CIxneTro.Default_UserSetting(7), Integer)

                WriteCookies(ValviNixUser)

                Messagein = New Components.ValviNixMessage
                Messagein.Message = "登陆成功"
                Messages.Add(Messagein)
                If _IsQuickLogin Then
                    CType(Page.FindControl("MyValviNixMessage"), ValviNixMessage).DataSource = Messages
                    CType(Page.FindControl("MyValviNixMessage"), ValviNixMessage).MessageType = 1
                    Page.FindControl("MyValviNixMessage").Visible = True
                    Page.FindControl("MyValviNixNewInfo").Visible = False

                    Page.FindControl("MyForumGroupsList").Visible = False
                    Page.FindControl("MyValviNixLink").Visible = False

                    Page.FindControl("MyValviNixControls").Visible = False
                Else
                    ' The standard form finds the message panel through Parent. The error paths
                    ' and quick-login use Page.FindControl instead.
                    CType(Parent.FindControl("MyValviNixMessage"), ValviNixMessage).DataSource = Messages
                    CType(Parent.FindControl("MyValviNixMessage"), ValviNixMessage).MessageType = 1
                    Parent.FindControl("MyValviNixMessage").Visible = True
                End If
                ' Writes a meta refresh tag directly into the response, so the browser loads
                ' IxneTro.aspx two seconds after showing the message.
                HttpContext.Current.Response.Write("<meta HTTP-EQUIV=REFRESH CONTENT='2; URL=IxneTro.aspx'>")
            Else
                IsErr = True
                Messagein = New Components.ValviNixMessage
                Messagein.Message = "您的用户名并不存在，或者您的密码错误，或者您的帐号已被管理员锁定。"
                Messages.Add(Messagein)
                If _IsQuickLogin Then
                    Page.FindControl("MyValviNixNewInfo").Visible = False
                    Page.FindControl("MyForumGroupsList").Visible = False
                    Page.FindControl("MyValviNixLink").Visible = False
                    Page.FindControl("MyValviNixControls").Visible = False
                End If
                CType(Page.FindControl("MyValviNixMessage"), ValviNixMessage).DataSource = Messages
                Page.FindControl("MyValviNixMessage").Visible = True
                Exit Sub
            End If

        End Sub

        ''' <summary>
        ''' Builds a single cookie named "IxneTro" holding the user's name, hashed password, group,
        ''' hidden flag and ID, with a lifetime chosen from UserCookies.
        ''' </summary>
        Private Sub WriteCookies(ByVal ValviNixUser As ValviNixUser)
            Dim myCookie As New HttpCookie("IxneTro")
            ' Values 1, 2 and 3 set expiry one day, one month and one year ahead. Value 0, or any
            ' other value, stores 0 and leaves Expires unset, which makes the browser keep it only
            ' for the session.
            Select Case ValviNixUser.UserCookies
                Case 0
                    myCookie.Values("UserCookies") = 0
                Case 1
                    myCookie.Values("UserCookies") = 1
                    myCookie.Expires = DateTime.Now.AddDays(1)
                Case 2
                    myCookie.Values("UserCookies") = 2
                    myCookie.Expires = DateTime.Now.AddMonths(1)
                Case 3
                    myCookie.Values("UserCookies") = 3
                    myCookie.Expires = DateTime.Now.AddYears(1)
                Case Else
                    myCookie.Values("UserCookies") = 0
            End Select

            ' The path comes from configuration and limits which request paths the browser sends
            ' this cookie with.
            myCookie.Path = _ForumConfig.CIxneTro.Default_Cookies
            myCookie.Values("ValviNixUserName") = ValviNixUser.UserName
            myCookie.Values("ValviNixUserPassword") = ValviNixUser.UserPassword
            myCookie.Values("ValviNixUserGroup") = ValviNixUser.UserGroup
            myCookie.Values("ValviNixUserHidden") = ValviNixUser.UserHidden
            myCookie.Values("ValviNixUserID") = ValviNixUser.UserID
            HttpContext.Current.Response.Cookies.Add(myCookie)
        End Sub
    End Class


End Namespace
