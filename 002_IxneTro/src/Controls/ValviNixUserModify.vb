Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports IxneTro.Components
Imports IxneTro.ValviNixCheck
Imports System.Web.Security.FormsAuthentication

Namespace Controls

    ''' <summary>
    ''' Pages use this as a child control that builds its user-profile edit form from a user-control
    ''' template. The first request fills the form from the stored user record, and a postback
    ''' writes the form back. It has two modes: in admin mode it edits the user named by
    ''' ModifyUserName and exposes forum statistics. Otherwise it edits the logged-in user held in
    ''' the forum config and requires the old password.
    ''' </summary>
    <ParseChildren(True)> _
    Public Class ValviNixUserModify : Inherits Control : Implements INamingContainer

#Region "私有变量"
        '基本资料
        Private UserPassword As TextBox
        Private UserSex As RadioButtonList
        Private UserQuestion As TextBox
        Private UserAnswer As TextBox
        ''' <summary>
        ''' Hidden field that receives the stored answer when the form is shown; on submit it is
        ''' compared with the visible answer box to tell whether the user changed it.
        ''' </summary>
        Private UserHAnswer As HtmlControls.HtmlInputHidden
        Private UserTitle As TextBox
        Private UserFace As TextBox
        Private ImgUserFace As Image
        Private FaceHeight As TextBox
        Private FaceWidth As TextBox
        Private UserBirthday As TextBox
        Private UserClassName As ValviNixUserClass

        '联系方式
        Private UserSign As TextBox
        Private UserEmail As TextBox
        Private HomePage As TextBox
        Private UserOICQ As TextBox
        Private UserICQ As TextBox
        Private UserMSN As TextBox

        '详细资料
        Private UserInfo0 As TextBox
        Private UserInfo1 As TextBox
        Private UserInfo2 As TextBox
        Private UserInfo3 As TextBox
        Private UserInfo4 As TextBox
        Private UserInfo5 As TextBox
        Private UserInfo6 As DropDownList
        Private UserInfo7 As DropDownList
        Private UserInfo8 As DropDownList
        Private UserInfo9 As DropDownList
        Private UserInfo10 As DropDownList
        Private UserInfo11 As DropDownList
        Private UserInfo12 As TextBox
        Private UserInfo13 As CheckBoxList
        Private UserInfo14 As TextBox

        '论坛资料
        Private UserName As TextBox
        Private UserTopicNum As TextBox
        Private UserDelTopic As TextBox
        Private UserBestTopic As TextBox
        Private UserMoney As TextBox
        Private UserExperience As TextBox
        ''' <summary>
        ''' The group and grade pickers, like the other controls from UserName through UserVIPOver,
        ''' are only looked up in admin mode and stay Nothing otherwise, so every use of them sits
        ''' inside an _IsAdmin branch.
        ''' </summary>
        Private MyValviNixUserGroups As ValviNixUserGroups
        Private MyValviNixUserGrades As ValviNixUserGrades
        Private UserGradePic As TextBox
        Private UserRegTime As TextBox
        Private UserLastLogin As TextBox
        Private UserIsLocked As RadioButtonList
        ''' <summary>
        ''' Hidden field that carries the edited user's stored password value across the postback,
        ''' so an admin can leave the password box empty without clearing it.
        ''' </summary>
        Private UserHPassword As HtmlControls.HtmlInputHidden
        Private UserIsVIP As RadioButtonList
        Private UserVIPOver As TextBox
        Private UserIsOpen As RadioButtonList

        Private Submit_Update As Button

        ''' <summary>
        ''' These four values come only from the write-only properties below and must be assigned
        ''' before child controls are created, because CreateChildControls and ShowUser read them
        ''' directly.
        ''' </summary>
        Private _Template As String
        Private _ForumConfig As ForumConfig
        Private _IsAdmin As Boolean
        Private _ModifyUserName As String
#End Region

#Region "设置属性"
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

        Public WriteOnly Property IsAdmin() As Boolean
            Set(ByVal Value As Boolean)
                _IsAdmin = Value
            End Set
        End Property

        ''' <summary>
        ''' Only used in admin mode, as the name of the user whose record is loaded in ShowUser.
        ''' </summary>
        Public WriteOnly Property ModifyUserName() As String
            Set(ByVal Value As String)
                _ModifyUserName = Value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' A postback looks up posted fields before the page's Load hands on the config; the
        ''' children wait for it, and the page reads their fields after Load.
        ''' </summary>
        Protected Overrides Sub EnsureChildControls()
            If Not _ForumConfig Is Nothing Then MyBase.EnsureChildControls()
        End Sub

        Protected Overrides Sub CreateChildControls()
            ' A non-admin template path is taken as relative to the current skin's template path
            ' and gets it prefixed; an admin template path is used exactly as given.
            If Not _IsAdmin Then _Template = _ForumConfig.ValviNixSkin.Template & _Template
            ' The template is loaded through the hosting page, so the control must already sit on
            ' a page that is a TemplateControl when this runs.
            Dim ctl As Control = CType(Page, TemplateControl).LoadControl(_Template)
            InitializeTemplate(ctl)
            Controls.Add(ctl)
        End Sub

        '初始化控件
        Private Sub InitializeTemplate(ByVal Ctl As Control)
            If _IsAdmin Then
                ' FindControl searches the loaded template, so each control must exist there under
                ' exactly this ID and be of the field's type; a missing one leaves the field
                ' Nothing and fails later when it is used.
                UserName = Ctl.FindControl("UserName")
                MyValviNixUserGroups = Ctl.FindControl("MyValviNixUserGroups")
                ' The group and grade lists get their data sources here, before ShowUser sets
                ' their selected values from the record.
                MyValviNixUserGroups.DataSource = _ForumConfig.IIxneTroData.ValviNixUserGroups
                MyValviNixUserGrades = Ctl.FindControl("MyValviNixUserGrades")
                MyValviNixUserGrades.DataSource = _ForumConfig.IIxneTroData.ValviNixUserGrades
                UserGradePic = Ctl.FindControl("UserGradePic")
                UserTopicNum = Ctl.FindControl("UserTopicNum")
                UserDelTopic = Ctl.FindControl("UserDelTopic")
                UserBestTopic = Ctl.FindControl("UserBestTopic")
                UserMoney = Ctl.FindControl("UserMoney")
                UserExperience = Ctl.FindControl("UserExperience")
                UserRegTime = Ctl.FindControl("UserRegTime")
                UserLastLogin = Ctl.FindControl("UserLastLogin")
                UserIsLocked = Ctl.FindControl("UserIsLocked")
                UserHPassword = Ctl.FindControl("UserHPassword")
                UserIsVIP = Ctl.FindControl("UserIsVIP")
                UserVIPOver = Ctl.FindControl("UserVIPOver")
            End If

            ' These controls are looked up in both modes, so every template, admin or not, must
            ' provide them.
            UserPassword = Ctl.FindControl("UserPassword")
            UserSex = Ctl.FindControl("UserSex")
            UserQuestion = Ctl.FindControl("UserQuestion")
            UserAnswer = Ctl.FindControl("UserAnswer")
            UserHAnswer = Ctl.FindControl("UserHAnswer")
            UserTitle = Ctl.FindControl("UserTitle")
            UserFace = Ctl.FindControl("UserFace")
            ImgUserFace = Ctl.FindControl("ImgUserFace")
            FaceHeight = Ctl.FindControl("FaceHeight")
            FaceWidth = Ctl.FindControl("FaceWidth")
            UserBirthday = Ctl.FindControl("UserBirthday")
            UserClassName = Ctl.FindControl("UserClassName")

            UserSign = Ctl.FindControl("UserSign")
            UserEmail = Ctl.FindControl("UserEmail")
            HomePage = Ctl.FindControl("HomePage")
            UserOICQ = Ctl.FindControl("UserOICQ")
            UserICQ = Ctl.FindControl("UserICQ")
            UserMSN = Ctl.FindControl("UserMSN")
            UserIsOpen = Ctl.FindControl("UserIsOpen")

            UserInfo0 = Ctl.FindControl("UserInfo0")
            UserInfo1 = Ctl.FindControl("UserInfo1")
            UserInfo2 = Ctl.FindControl("UserInfo2")
            UserInfo3 = Ctl.FindControl("UserInfo3")
            UserInfo4 = Ctl.FindControl("UserInfo4")
            UserInfo5 = Ctl.FindControl("UserInfo5")
            UserInfo6 = Ctl.FindControl("UserInfo6")
            UserInfo7 = Ctl.FindControl("UserInfo7")
            UserInfo8 = Ctl.FindControl("UserInfo8")
            UserInfo9 = Ctl.FindControl("UserInfo9")
            UserInfo10 = Ctl.FindControl("UserInfo10")
            UserInfo11 = Ctl.FindControl("UserInfo11")
            UserInfo12 = Ctl.FindControl("UserInfo12")
            UserInfo13 = Ctl.FindControl("UserInfo13")
            UserInfo14 = Ctl.FindControl("UserInfo14")

            Submit_Update = Ctl.FindControl("Submit_Update")

            ' On a postback the form is not refilled, so the posted values survive to the click
            ' handler. The handler is attached while children are being created, which is early
            ' enough for the button's Click event to reach it. The record is only loaded on the
            ' first request.
            If Page.IsPostBack Then
                AddHandler Submit_Update.Click, AddressOf Submit_Update_Click
            Else
                ShowUser()
            End If
        End Sub

        ''' <summary>
        ''' Copies one stored user record into the form controls. In admin mode it reads the user
        ''' named by ModifyUserName and also fills the statistics fields; otherwise it reads the
        ''' logged-in user's name from the config.
        ''' </summary>
        Private Sub ShowUser()
            Dim MyValviNixUser As ValviNixUser
            If _IsAdmin Then
                MyValviNixUser = _ForumConfig.IIxneTroData.ValviNixUserModify(_ModifyUserName)
                UserName.Text = MyValviNixUser.UserName
                UserGradePic.Text = MyValviNixUser.UserGradePic
                UserTopicNum.Text = MyValviNixUser.UserTopicNum
                UserDelTopic.Text = MyValviNixUser.UserDelTopic
                UserBestTopic.Text = MyValviNixUser.UserBestTopic
                UserMoney.Text = MyValviNixUser.UserMoney
                UserExperience.Text = MyValviNixUser.UserExperience
                UserRegTime.Text = MyValviNixUser.UserRegTime
                UserLastLogin.Text = MyValviNixUser.UserLastLogin
                ' The lock state maps by position: 0 selects the first item, 1 the second, and any
                ' other value the third, so the radio list must have at least three items in that
                ' order.
                If MyValviNixUser.UserIsLocked = 0 Then
                    UserIsLocked.Items(0).Selected = True
                ElseIf MyValviNixUser.UserIsLocked = 1 Then
                    UserIsLocked.Items(1).Selected = True
                Else
                    UserIsLocked.Items(2).Selected = True
                End If
                ' The stored password value goes only into the hidden field, never into the
                ' password box; the click handler falls back to it when the box is left empty.
                UserHPassword.Value = MyValviNixUser.UserPassword
                ' VIP true selects the second item and false the first; UserIsOpen below uses the
                ' opposite order, with true selecting the first item.
                If MyValviNixUser.UserIsVIP Then
                    UserIsVIP.Items(1).Selected = True
                Else
                    UserIsVIP.Items(0).Selected = True
                End If
                UserVIPOver.Text = MyValviNixUser.UserVIPOver
                MyValviNixUserGroups.SelectValue = MyValviNixUser.UserGroupID
                MyValviNixUserGrades.SelectValue = CByte(MyValviNixUser.UserGrade)
            Else
                MyValviNixUser = _ForumConfig.IIxneTroData.ValviNixUserModify(_ForumConfig.ValviNixUser.UserName)
            End If

            ' A sex value of 1 selects the second item, and every other value selects the first.
            If MyValviNixUser.UserSex = 1 Then
                UserSex.Items(1).Selected = True
            Else
                UserSex.Items(0).Selected = True
            End If
            UserQuestion.Text = MyValviNixUser.UserQuestion
            UserAnswer.Text = MyValviNixUser.UserAnswer
            ' The stored answer is put in both the visible box and the hidden field, so an
            ' untouched answer posts back equal to the hidden value and is not hashed again on
            ' save.
            UserHAnswer.Value = MyValviNixUser.UserAnswer
            UserTitle.Text = MyValviNixUser.UserTitle
            UserFace.Text = MyValviNixUser.UserFace
            ' The avatar preview is only set for non-admin templates, where ImgUserFace is
            ' expected; ResolveUrl turns an application-relative path such as one starting with
            ' "~/" into a client URL.
            If Not _IsAdmin Then ImgUserFace.ImageUrl = ResolveUrl(MyValviNixUser.UserFace)
            FaceHeight.Text = MyValviNixUser.FaceHeight
            FaceWidth.Text = MyValviNixUser.FaceWidth
            UserBirthday.Text = MyValviNixUser.UserBirthday
            UserClassName.SelectText = MyValviNixUser.UserClassName


            UserEmail.Text = MyValviNixUser.UserEmail
            HomePage.Text = MyValviNixUser.HomePage
            UserOICQ.Text = MyValviNixUser.UserOICQ
            UserICQ.Text = MyValviNixUser.UserICQ
            UserMSN.Text = MyValviNixUser.UserMSN
            UserSign.Text = MyValviNixUser.UserSign
            If MyValviNixUser.UserIsOpen Then
                UserIsOpen.Items(0).Selected = True
            Else
                UserIsOpen.Items(1).Selected = True
            End If

            ' Detail fields are read from the record's indexer by position 0 to 14; the click
            ' handler writes them back the same way, in the same order.
            UserInfo0.Text = MyValviNixUser(0)
            UserInfo1.Text = MyValviNixUser(1)
            UserInfo2.Text = MyValviNixUser(2)
            UserInfo3.Text = MyValviNixUser(3)
            UserInfo4.Text = MyValviNixUser(4)
            UserInfo5.Text = MyValviNixUser(5)

            '预设性别
            Dim i As Integer
            ' Each drop-down selects the first item whose Value equals the stored string; when no
            ' item matches, the list keeps its default selection.
            For i = 0 To UserInfo6.Items.Count - 1
                If UserInfo6.Items(i).Value = MyValviNixUser(6) Then
                    UserInfo6.Items(i).Selected = True
                    Exit For
                End If
            Next

            '预设婚姻状况
            For i = 0 To UserInfo7.Items.Count - 1
                If UserInfo7.Items(i).Value = MyValviNixUser(7) Then
                    UserInfo7.Items(i).Selected = True
                    Exit For
                End If
            Next

            '预设生日
            For i = 0 To UserInfo8.Items.Count - 1
                If UserInfo8.Items(i).Value = MyValviNixUser(8) Then
                    UserInfo8.Items(i).Selected = True
                    Exit For
                End If
            Next

            '预设年收入
            For i = 0 To UserInfo9.Items.Count - 1
                If UserInfo9.Items(i).Value = MyValviNixUser(9) Then
                    UserInfo9.Items(i).Selected = True
                    Exit For
                End If
            Next

            '预设教育程度
            For i = 0 To UserInfo10.Items.Count - 1
                If UserInfo10.Items(i).Value = MyValviNixUser(10) Then
                    UserInfo10.Items(i).Selected = True
                    Exit For
                End If
            Next

            '预设喜欢的汉坊
            For i = 0 To UserInfo11.Items.Count - 1
                If UserInfo11.Items(i).Value = MyValviNixUser(11) Then
                    UserInfo11.Items(i).Selected = True
                    Exit For
                End If
            Next

            UserInfo12.Text = MyValviNixUser(12)

            '预设工作行业
            Dim tmpMyValviNixUserInfo13() As String
            ' The stored multi-choice value is a comma-separated list, as built by the click
            ' handler, for example "b,d".
            tmpMyValviNixUserInfo13 = Split(MyValviNixUser(13), ",")
            Dim j As Integer
            Dim k As Integer
            j = 0
            ' The search for each item starts at j, the position of the previous match, so this
            ' relies on the stored values appearing in the same order as the list items. With
            ' items a, b, c, d and stored "b,d", b matches at position 0, c finds nothing from
            ' position 0, and d matches at position 1.
            For i = 0 To UserInfo13.Items.Count - 1
                For k = j To tmpMyValviNixUserInfo13.Length - 1
                    If UserInfo13.Items(i).Value = tmpMyValviNixUserInfo13(k) Then
                        UserInfo13.Items(i).Selected = True
                        j = k
                        Exit For
                    End If
                Next
            Next

            UserInfo14.Text = MyValviNixUser(14)
            ' Releases the local reference; the form controls already hold every value that is
            ' needed.
            MyValviNixUser = Nothing
        End Sub

        ''' <summary>
        ''' Validates and saves the posted form. Errors and the non-admin success message are shown
        ''' by swapping visibility between sibling controls named MyValviNixUserModify and
        ''' MyValviNixMessage in the parent, so the parent must contain both. Admin success leaves
        ''' the page through Server.Transfer.
        ''' </summary>
        Private Sub Submit_Update_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim ShowErr As Boolean
            Dim MyValviNixMessage As Components.ValviNixMessage
            Dim MyValviNixMessages As New ValviNixMessages
            If Not _IsAdmin Then
                ' A non-admin must type the old password. An empty field and a wrong one each add
                ' a single message, because the second check only runs when the field is filled.
                If HttpContext.Current.Request.Form("UserOldPassword") = "" Then
                    ShowErr = True
                    MyValviNixMessage = New Components.ValviNixMessage
                    MyValviNixMessage.Message = "你必须提供旧密码才可以进行资料修改。"
                    MyValviNixMessages.Add(MyValviNixMessage)
                Else
                    ' HashPasswordForStoringInConfigFile returns 32 uppercase hex digits for MD5;
                    ' Mid from character 9 for 16 keeps the middle 16 digits, and LCase makes them
                    ' lowercase, the form compared with the stored password. Passwords and answers
                    ' are hashed the same way below.
                    If LCase(Mid(HashPasswordForStoringInConfigFile( _
                        HttpContext.Current.Request.Form("UserOldPassword"), "md5"), 9, 16)) _
                      <> _ForumConfig.ValviNixUser.UserPassword Then
                        ShowErr = True
                        MyValviNixMessage = New Components.ValviNixMessage
                        MyValviNixMessage.Message = "你提供的旧密码和现在的密码不相符，请重新输入。"
                        MyValviNixMessages.Add(MyValviNixMessage)
                    End If
                End If
            End If

            If ShowErr Then
                ' On failure nothing is saved; the form is hidden and the message control gets the
                ' collected error list.
                Parent.FindControl("MyValviNixUserModify").Visible = False
                CType(Parent.FindControl("MyValviNixMessage"), ValviNixMessage).DataSource = MyValviNixMessages
                Parent.FindControl("MyValviNixMessage").Visible = True
            Else
                Dim MyValviNixUser As New ValviNixUser
                Dim i As Integer
                If _IsAdmin Then
                    MyValviNixUser.UserName = UserName.Text
                    ' The group and grade IDs are read straight from the posted form fields
                    ' ValviNixUserGroup and ValviNixUserGrade, not from the picker controls. The
                    ' matching group name and grade name are then copied in by a linear search;
                    ' when no group or grade matches, its name is left unset.
                    MyValviNixUser.UserGroupID = HttpContext.Current.Request.Form("ValviNixUserGroup")
                    Dim MyValviNixUserGroups As Components.ValviNixUserGroups = _ForumConfig.IIxneTroData.ValviNixUserGroups()
                    Dim MyValviNixUserGroup As Components.ValviNixUserGroup
                    For i = 0 To MyValviNixUserGroups.Count - 1
                        MyValviNixUserGroup = CType(MyValviNixUserGroups(i), Components.ValviNixUserGroup)
                        If MyValviNixUserGroup.UserGroupID = MyValviNixUser.UserGroupID Then
                            MyValviNixUser.UserGroup = MyValviNixUserGroup.UserGroupName
                            Exit For
                        End If
                    Next
                    MyValviNixUserGroup = Nothing
                    MyValviNixUserGroups = Nothing

                    MyValviNixUser.UserGrade = HttpContext.Current.Request.Form("ValviNixUserGrade")
                    Dim MyValviNixUserGrades As Components.ValviNixUserGrades = _ForumConfig.IIxneTroData.ValviNixUserGrades()
                    Dim MyValviNixUserGrade As Components.ValviNixUserGrade
                    For i = 0 To MyValviNixUserGrades.Count - 1
                        MyValviNixUserGrade = CType(MyValviNixUserGrades(i), Components.ValviNixUserGrade)
                        If MyValviNixUserGrade.UserGrade = MyValviNixUser.UserGrade Then
                            MyValviNixUser.UserGradeName = MyValviNixUserGrade.UserGradeName
                            Exit For
                        End If
                    Next
                    MyValviNixUserGrade = Nothing
                    MyValviNixUserGrades = Nothing

                    MyValviNixUser.UserGradePic = UserGradePic.Text
                    MyValviNixUser.UserTopicNum = UserTopicNum.Text
                    MyValviNixUser.UserDelTopic = UserDelTopic.Text
                    MyValviNixUser.UserBestTopic = UserBestTopic.Text
                    MyValviNixUser.UserMoney = UserMoney.Text
                    MyValviNixUser.UserExperience = UserExperience.Text
                    MyValviNixUser.UserRegTime = UserRegTime.Text
                    MyValviNixUser.UserLastLogin = UserLastLogin.Text
                    ' The lock state is saved as the selected item's Value, whereas ShowUser
                    ' chooses the item by position, so the item values must be 0, 1 and the third
                    ' state in that order.
                    MyValviNixUser.UserIsLocked = UserIsLocked.SelectedValue
                    If UserIsVIP.Items(1).Selected Then
                        MyValviNixUser.UserIsVIP = True
                    Else
                        MyValviNixUser.UserIsVIP = False
                    End If
                    MyValviNixUser.UserVIPOver = UserVIPOver.Text
                Else
                    MyValviNixUser.UserName = _ForumConfig.ValviNixUser.UserName
                End If

                ' An empty password box keeps the current password: in admin mode the value from
                ' the hidden field loaded by ShowUser, and otherwise the logged-in user's stored
                ' value from the config.
                If Not UserPassword.Text = "" Then
                    MyValviNixUser.UserPassword = LCase(Mid(HashPasswordForStoringInConfigFile(UserPassword.Text, "md5"), 9, 16))
                Else
                    If _IsAdmin Then
                        MyValviNixUser.UserPassword = UserHPassword.Value
                    Else
                        MyValviNixUser.UserPassword = _ForumConfig.ValviNixUser.UserPassword
                    End If
                End If
                MyValviNixUser.UserQuestion = UserQuestion.Text
                ' The answer is hashed only when its text differs from the hidden copy of the
                ' stored value; an unchanged answer is saved as stored, without hashing it a
                ' second time.
                If Not UserAnswer.Text = UserHAnswer.Value Then
                    MyValviNixUser.UserAnswer = LCase(Mid(HashPasswordForStoringInConfigFile(UserAnswer.Text, "md5"), 9, 16))
                Else
                    MyValviNixUser.UserAnswer = UserHAnswer.Value
                End If

                ' Titles are kept only when setting 29 is 1 and the logged-in user's topic count
                ' is at least setting 38; a longer title is cut to setting 30 characters. With a
                ' limit of 10, a 14-character title keeps its first 10. An empty title in the
                ' allowed case leaves UserTitle unset on the new record.
                If CInt(_ForumConfig.CIxneTro.Default_Setting(29)) = 1 Then
                    If _ForumConfig.ValviNixUser.UserTopicNum >= CInt(_ForumConfig.CIxneTro.Default_Setting(38)) Then
                        If Not UserTitle.Text = "" Then
                            If UserTitle.Text.Length > CInt(_ForumConfig.CIxneTro.Default_Setting(30)) Then
                                MyValviNixUser.UserTitle = Left(UserTitle.Text, CInt(_ForumConfig.CIxneTro.Default_Setting(30)))
                            Else
                                MyValviNixUser.UserTitle = UserTitle.Text
                            End If
                        End If
                    Else
                        MyValviNixUser.UserTitle = ""
                    End If
                Else
                    MyValviNixUser.UserTitle = ""
                End If
                ' Sex is saved as the selected item's Value, while ShowUser selects by position,
                ' so the second item's value has to be 1.
                MyValviNixUser.UserSex = UserSex.SelectedValue
                MyValviNixUser.UserFace = UserFace.Text
                ' A size that is empty, not a number or over 255 takes the largest allowed, as a size
                ' over that largest does.
                Dim FaceSize As Byte
                If Not Byte.TryParse(FaceWidth.Text, FaceSize) OrElse FaceSize > CByte(_ForumConfig.CIxneTro.Default_Setting(23)) Then
                    MyValviNixUser.FaceWidth = CByte(_ForumConfig.CIxneTro.Default_Setting(23))
                Else
                    MyValviNixUser.FaceWidth = FaceSize
                End If
                If Not Byte.TryParse(FaceHeight.Text, FaceSize) OrElse FaceSize > CByte(_ForumConfig.CIxneTro.Default_Setting(24)) Then
                    MyValviNixUser.FaceHeight = CByte(_ForumConfig.CIxneTro.Default_Setting(24))
                Else
                    MyValviNixUser.FaceHeight = FaceSize
                End If
                MyValviNixUser.UserBirthday = UserBirthday.Text
                ' The class name is read from the raw posted field UserClassName rather than from
                ' the ValviNixUserClass control's properties.
                MyValviNixUser.UserClassName = HttpContext.Current.Request.Form("UserClassName")

                MyValviNixUser.UserSign = UserSign.Text
                MyValviNixUser.HomePage = HomePage.Text
                ' An empty email box falls back to the email of the logged-in user in the config
                ' rather than clearing the field.
                If UserEmail.Text = "" Then
                    MyValviNixUser.UserEmail = _ForumConfig.ValviNixUser.UserEmail
                Else
                    MyValviNixUser.UserEmail = UserEmail.Text
                End If
                MyValviNixUser.UserOICQ = UserOICQ.Text
                MyValviNixUser.UserICQ = UserICQ.Text
                MyValviNixUser.UserMSN = UserMSN.Text
                ' The first radio item means open, matching the order ShowUser uses when it
                ' selects it.
                If UserIsOpen.Items(0).Selected Then
                    MyValviNixUser.UserIsOpen = True
                Else
                    MyValviNixUser.UserIsOpen = False
                End If

                Dim tmpMyValviNixUserInfo0 As String = UserInfo0.Text
                Dim tmpMyValviNixUserInfo1 As String = UserInfo1.Text
                Dim tmpMyValviNixUserInfo2 As String = UserInfo2.Text
                Dim tmpMyValviNixUserInfo3 As String = UserInfo3.Text
                Dim tmpMyValviNixUserInfo4 As String = UserInfo4.Text
                Dim tmpMyValviNixUserInfo5 As String = UserInfo5.Text
                Dim tmpMyValviNixUserInfo6 As String = UserInfo6.SelectedValue
                Dim tmpMyValviNixUserInfo7 As String = UserInfo7.SelectedValue
                Dim tmpMyValviNixUserInfo8 As String = UserInfo8.SelectedValue
                Dim tmpMyValviNixUserInfo9 As String = UserInfo9.SelectedValue
                Dim tmpMyValviNixUserInfo10 As String = UserInfo10.SelectedValue
                Dim tmpMyValviNixUserInfo11 As String = UserInfo11.SelectedValue
                Dim tmpMyValviNixUserInfo12 As String = UserInfo12.Text
                Dim tmpMyValviNixUserInfo13 As String
                ' Each selected value is added with a leading comma, and the first comma is
                ' removed afterwards: selecting a and c gives ",a,c" and then "a,c". With nothing
                ' selected the string stays empty and the Remove is skipped.
                For i = 0 To UserInfo13.Items.Count - 1
                    If UserInfo13.Items(i).Selected Then
                        tmpMyValviNixUserInfo13 = tmpMyValviNixUserInfo13 & ","
                        tmpMyValviNixUserInfo13 = tmpMyValviNixUserInfo13 & UserInfo13.Items(i).Value
                    End If
                Next
                If Not tmpMyValviNixUserInfo13 = "" Then tmpMyValviNixUserInfo13 = tmpMyValviNixUserInfo13.Remove(0, 1)
                Dim tmpMyValviNixUserInfo14 As String = UserInfo14.Text

                Dim tmpMyValviNixUserInfo() As String
                ' The fifteen detail values are joined in index order, with "|||" between each
                ' pair, into one string, for example "x|||y|||...". That string is written to slot
                ' 0 of the record. Any value that itself contains "|||" becomes part of that
                ' joined string unchanged.
                tmpMyValviNixUserInfo = New String() {tmpMyValviNixUserInfo0, "|||", tmpMyValviNixUserInfo1, "|||", _
                                                   tmpMyValviNixUserInfo2, "|||", tmpMyValviNixUserInfo3, "|||", _
                                                   tmpMyValviNixUserInfo4, "|||", tmpMyValviNixUserInfo5, "|||", _
                                                   tmpMyValviNixUserInfo6, "|||", tmpMyValviNixUserInfo7, "|||", _
                                                   tmpMyValviNixUserInfo8, "|||", tmpMyValviNixUserInfo9, "|||", _
                                                   tmpMyValviNixUserInfo10, "|||", tmpMyValviNixUserInfo11, "|||", _
                                                   tmpMyValviNixUserInfo12, "|||", tmpMyValviNixUserInfo13, "|||", _
                                                   tmpMyValviNixUserInfo14}
                MyValviNixUser(0) = String.Concat(tmpMyValviNixUserInfo)

                ' The admin flag is passed to the save call along with the record; when the save
                ' returns False, nothing is logged and no message is shown.
                If _ForumConfig.IIxneTroData.ValviNixSaveUserModify(MyValviNixUser, _IsAdmin) Then
                    If _IsAdmin Then
                        ' Admin success writes a log entry naming the edited user and then
                        ' transfers to the message page, which ends the current request.
                        _ForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "修改用户" & MyValviNixUser.UserName & "资料成功。", 0, MyValviNixUser.UserName, HttpContext.Current.Request.CurrentExecutionFilePath)
                        HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=修改用户" & MyValviNixUser.UserName & "资料成功！")
                    Else
                        ' After a non-admin save, the user is fetched again with the saved name
                        ' and password, and the success message replaces the form through the same
                        ' sibling controls used for errors, with message type 1.
                        _ForumConfig.IIxneTroData.ValviNixGetUser(0, MyValviNixUser.UserName, MyValviNixUser.UserPassword, 1, 0, 0, True)
                        MyValviNixMessage = New Components.ValviNixMessage
                        MyValviNixMessage.Message = "修改用户资料成功。"
                        MyValviNixMessages.Add(MyValviNixMessage)
                        CType(Parent.FindControl("MyValviNixMessage"), ValviNixMessage).DataSource = MyValviNixMessages
                        CType(Parent.FindControl("MyValviNixMessage"), ValviNixMessage).MessageType = 1
                        Parent.FindControl("MyValviNixMessage").Visible = True
                        Parent.FindControl("MyValviNixUserModify").Visible = False
                    End If
                End If
            End If
            ' Both message references are cleared on every path, including after an error.
            MyValviNixMessage = Nothing
            MyValviNixMessages = Nothing
        End Sub

    End Class
End Namespace
