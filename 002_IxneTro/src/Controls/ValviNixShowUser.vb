Imports System
Imports System.ComponentModel.Design
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports IxneTro.ValviNixCheck

Namespace Controls
    ''' <summary>
    ''' Shows one member's profile. CreateChildControls loads a skin template, and
    ''' InitializeTemplate fetches the user named by UserName through ForumConfig's data layer and
    ''' writes each field into a Literal found by ID in that template. ForumConfig and UserName must
    ''' both be set before child controls are built, because the template path and the lookup depend
    ''' on them. Empty contact fields fall back to a gray 未填 marker, and the fifteen UserInfo fields
    ''' show 保密 unless the viewer may see them.
    ''' </summary>
    Public Class ValviNixShowUser
        Inherits Control
        Implements INamingContainer

#Region "Controls-Properties"
        ''' <summary>
        ''' File name appended to the skin's template folder from ForumConfig to form the path
        ''' loaded in CreateChildControls.
        ''' </summary>
        Dim _Template As String
        ''' <summary>
        ''' Name of the member to show; InitializeTemplate passes it to ValviNixUserModify to fetch
        ''' the record.
        ''' </summary>
        Dim _UserName As String
        ''' <summary>
        ''' Supplies the skin path, the data layer and the signed-in user; until it is set,
        ''' EnsureChildControls builds nothing.
        ''' </summary>
        Private _ForumConfig As ForumConfig

        Public WriteOnly Property Template() As String
            Set(ByVal Value As String)
                _Template = Value
            End Set
        End Property

        Public WriteOnly Property UserName() As String
            Set(ByVal Value As String)
                _UserName = Value
            End Set
        End Property

        Public WriteOnly Property ForumConfig() As ForumConfig
            Set(ByVal Value As ForumConfig)
                _ForumConfig = Value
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

        ''' <summary>
        ''' Loads the template, fills its Literals and only then adds it to this control's tree.
        ''' With a null ForumConfig the path lookup would fail, which the EnsureChildControls guard
        ''' prevents.
        ''' </summary>
        Protected Overloads Overrides Sub CreateChildControls()
            Dim childTab As Control

            childTab = Page.LoadControl(_ForumConfig.ValviNixSkin.Template + _Template)
            InitializeTemplate(childTab)
            Controls.Add(childTab)
        End Sub

        ''' <summary>
        ''' Every ID looked up below must exist as a Literal in the template. FindControl returns
        ''' Nothing for a missing ID, and the following .Text assignment then throws.
        ''' </summary>
        Private Sub InitializeTemplate(ByVal Ctl As Control)
            Dim MyValviNixUser As Components.ValviNixUser
            Dim MyValviNixText As Literal
            MyValviNixUser = _ForumConfig.IIxneTroData.ValviNixUserModify(_UserName)

            MyValviNixText = CType(Ctl.FindControl("UserSex"), Literal)
            ' The Integer overload of IIf below treats only the value 1 as true, so a UserSex
            ' value of 1 shows 男 and any other value shows 女.
            MyValviNixText.Text = IIf(MyValviNixUser.UserSex, "男", "女")
            MyValviNixText = CType(Ctl.FindControl("UserBirthday"), Literal)
            ' The encoded birthday is shown unless it is empty, when the gray marker replaces it.
            ' Nothing compares equal to "" in VB, so a missing value also gets the marker.
            MyValviNixText.Text = IIIf(HttpUtility.HtmlEncode(MyValviNixUser.UserBirthday), "<font color=gray>未填</font>")
            MyValviNixText = CType(Ctl.FindControl("UserEmail"), Literal)
            ' The address is HTML-encoded in both the mailto target and the link text. No fallback
            ' marker applies, so an empty address yields an empty link.
            MyValviNixText.Text = "<a href=""mailto:" + HttpUtility.HtmlEncode(MyValviNixUser.UserEmail) + """>" + HttpUtility.HtmlEncode(MyValviNixUser.UserEmail) + "</a>"
            MyValviNixText = CType(Ctl.FindControl("UserOICQ"), Literal)
            MyValviNixText.Text = IIIf(HttpUtility.HtmlEncode(MyValviNixUser.UserOICQ), "<font color=gray>未填</font>")
            MyValviNixText = CType(Ctl.FindControl("UserICQ"), Literal)
            MyValviNixText.Text = IIIf(HttpUtility.HtmlEncode(MyValviNixUser.UserICQ), "<font color=gray>未填</font>")
            MyValviNixText = CType(Ctl.FindControl("UserMSN"), Literal)
            MyValviNixText.Text = IIIf(HttpUtility.HtmlEncode(MyValviNixUser.UserMSN), "<font color=gray>未填</font>")
            MyValviNixText = CType(Ctl.FindControl("HomePage"), Literal)
            MyValviNixText.Text = IIIf(MyValviNixUser.HomePage, "<a href=""" + HttpUtility.HtmlEncode(If(LCase(MyValviNixUser.HomePage) Like "http://*" Or LCase(MyValviNixUser.HomePage) Like "https://*", MyValviNixUser.HomePage, "http://" & MyValviNixUser.HomePage)) + """ Target=""_blank"">" + HttpUtility.HtmlEncode(MyValviNixUser.HomePage) + "</a>", "<font color=gray>未填</font>")
            Dim IsSelfOrMaster As Boolean = False
            ' The viewer is privileged when viewing their own profile or when ForumConfig's
            ' signed-in user has Master set; the UserInfo fields below use this flag.
            If MyValviNixUser.UserName = _ForumConfig.ValviNixUser.UserName Then IsSelfOrMaster = True Else If _ForumConfig.ValviNixUser.Master Then IsSelfOrMaster = True
            MyValviNixText = CType(Ctl.FindControl("UserInfo0"), Literal)
            ' Each UserInfo field N shows the encoded item at index N of the user record when the
            ' viewer is privileged or UserIsOpen is set. It shows the gray 保密 marker only when
            ' both are false, and the template must hold UserInfo0 through UserInfo14.
            MyValviNixText.Text = IIf(MyValviNixUser.UserIsOpen, IsSelfOrMaster, HttpUtility.HtmlEncode(MyValviNixUser(0)), "<font color=gray>保密</font>")
            MyValviNixText = CType(Ctl.FindControl("UserInfo1"), Literal)
            MyValviNixText.Text = IIf(MyValviNixUser.UserIsOpen, IsSelfOrMaster, HttpUtility.HtmlEncode(MyValviNixUser(1)), "<font color=gray>保密</font>")
            MyValviNixText = CType(Ctl.FindControl("UserInfo2"), Literal)
            MyValviNixText.Text = IIf(MyValviNixUser.UserIsOpen, IsSelfOrMaster, HttpUtility.HtmlEncode(MyValviNixUser(2)), "<font color=gray>保密</font>")
            MyValviNixText = CType(Ctl.FindControl("UserInfo3"), Literal)
            MyValviNixText.Text = IIf(MyValviNixUser.UserIsOpen, IsSelfOrMaster, HttpUtility.HtmlEncode(MyValviNixUser(3)), "<font color=gray>保密</font>")
            MyValviNixText = CType(Ctl.FindControl("UserInfo4"), Literal)
            MyValviNixText.Text = IIf(MyValviNixUser.UserIsOpen, IsSelfOrMaster, HttpUtility.HtmlEncode(MyValviNixUser(4)), "<font color=gray>保密</font>")
            MyValviNixText = CType(Ctl.FindControl("UserInfo5"), Literal)
            MyValviNixText.Text = IIf(MyValviNixUser.UserIsOpen, IsSelfOrMaster, HttpUtility.HtmlEncode(MyValviNixUser(5)), "<font color=gray>保密</font>")
            MyValviNixText = CType(Ctl.FindControl("UserInfo6"), Literal)
            MyValviNixText.Text = IIf(MyValviNixUser.UserIsOpen, IsSelfOrMaster, HttpUtility.HtmlEncode(MyValviNixUser(6)), "<font color=gray>保密</font>")
            MyValviNixText = CType(Ctl.FindControl("UserInfo7"), Literal)
            MyValviNixText.Text = IIf(MyValviNixUser.UserIsOpen, IsSelfOrMaster, HttpUtility.HtmlEncode(MyValviNixUser(7)), "<font color=gray>保密</font>")
            MyValviNixText = CType(Ctl.FindControl("UserInfo8"), Literal)
            MyValviNixText.Text = IIf(MyValviNixUser.UserIsOpen, IsSelfOrMaster, HttpUtility.HtmlEncode(MyValviNixUser(8)), "<font color=gray>保密</font>")
            MyValviNixText = CType(Ctl.FindControl("UserInfo9"), Literal)
            MyValviNixText.Text = IIf(MyValviNixUser.UserIsOpen, IsSelfOrMaster, HttpUtility.HtmlEncode(MyValviNixUser(9)), "<font color=gray>保密</font>")
            MyValviNixText = CType(Ctl.FindControl("UserInfo10"), Literal)
            MyValviNixText.Text = IIf(MyValviNixUser.UserIsOpen, IsSelfOrMaster, HttpUtility.HtmlEncode(MyValviNixUser(10)), "<font color=gray>保密</font>")
            MyValviNixText = CType(Ctl.FindControl("UserInfo11"), Literal)
            MyValviNixText.Text = IIf(MyValviNixUser.UserIsOpen, IsSelfOrMaster, HttpUtility.HtmlEncode(MyValviNixUser(11)), "<font color=gray>保密</font>")
            MyValviNixText = CType(Ctl.FindControl("UserInfo12"), Literal)
            MyValviNixText.Text = IIf(MyValviNixUser.UserIsOpen, IsSelfOrMaster, HttpUtility.HtmlEncode(MyValviNixUser(12)), "<font color=gray>保密</font>")
            MyValviNixText = CType(Ctl.FindControl("UserInfo13"), Literal)
            MyValviNixText.Text = IIf(MyValviNixUser.UserIsOpen, IsSelfOrMaster, HttpUtility.HtmlEncode(MyValviNixUser(13)), "<font color=gray>保密</font>")
            MyValviNixText = CType(Ctl.FindControl("UserInfo14"), Literal)
            MyValviNixText.Text = IIf(MyValviNixUser.UserIsOpen, IsSelfOrMaster, HttpUtility.HtmlEncode(MyValviNixUser(14)), "<font color=gray>保密</font>")

            MyValviNixText = CType(Ctl.FindControl("UserGradeName"), Literal)
            MyValviNixText.Text = MyValviNixUser.UserGradeName
            MyValviNixText = CType(Ctl.FindControl("UserBestTopic"), Literal)
            MyValviNixText.Text = MyValviNixUser.UserBestTopic
            MyValviNixText = CType(Ctl.FindControl("UserRegTime"), Literal)
            MyValviNixText.Text = MyValviNixUser.UserRegTime
            MyValviNixText = CType(Ctl.FindControl("UserDelNum"), Literal)
            MyValviNixText.Text = MyValviNixUser.UserDelTopic
            MyValviNixText = CType(Ctl.FindControl("UserPostNum"), Literal)
            MyValviNixText.Text = MyValviNixUser.UserTopicNum
            MyValviNixText = CType(Ctl.FindControl("UserDelCount"), Literal)
            ' Ratio of deleted to posted topics, with zero posts giving 0 instead of a division by
            ' zero. For example, 3 deleted of 12 posted gives 0.25, which FormatPercent renders as
            ' 25 percent in the current culture's format.
            MyValviNixText.Text = FormatPercent(If(MyValviNixUser.UserTopicNum = 0, 0, MyValviNixUser.UserDelTopic / MyValviNixUser.UserTopicNum))
            MyValviNixText = CType(Ctl.FindControl("UserMoney"), Literal)
            MyValviNixText.Text = MyValviNixUser.UserMoney
            MyValviNixText = CType(Ctl.FindControl("UserLoginNum"), Literal)
            MyValviNixText.Text = MyValviNixUser.UserLoginNum
            MyValviNixText = CType(Ctl.FindControl("UserClassName"), Literal)
            MyValviNixText.Text = MyValviNixUser.UserClassName
            MyValviNixText = CType(Ctl.FindControl("UserLastLogin"), Literal)
            MyValviNixText.Text = MyValviNixUser.UserLastLogin
            MyValviNixText = CType(Ctl.FindControl("UserExperience"), Literal)
            MyValviNixText.Text = MyValviNixUser.UserExperience
            MyValviNixText = CType(Ctl.FindControl("UserMoneyCount"), Literal)
            ' UserMoneyCount receives the same UserMoney value as the UserMoney Literal above.
            MyValviNixText.Text = MyValviNixUser.UserMoney
        End Sub
        ''' <summary>
        ''' Returns TrueStr only when Expression is exactly 1; 0, -1 or any other number returns
        ''' FalseStr.
        ''' </summary>
        Private Function IIf(ByVal Expression As Integer, ByVal TrueStr As String, ByVal FalseStr As String) As String
            If Expression = 1 Then
                IIf = TrueStr
            Else
                IIf = FalseStr
            End If
        End Function

        ''' <summary>
        ''' IsUserSelf is checked before Type, so either flag being true returns TrueStr; FalseStr
        ''' needs both to be false.
        ''' </summary>
        Private Function IIf(ByVal Type As Boolean, ByVal IsUserSelf As Boolean, ByVal TrueStr As String, ByVal FalseStr As String) As String
            If IsUserSelf Then
                IIf = TrueStr
            ElseIf Type Then
                IIf = TrueStr
            Else
                IIf = FalseStr
            End If
        End Function

        ''' <summary>
        ''' Returns Str itself unless it is empty or Nothing, in which case it returns ReturnStr.
        ''' </summary>
        Private Function IIIf(ByVal Str As String, ByVal ReturnStr As String) As String
            If Str = "" Then
                IIIf = ReturnStr
            Else
                IIIf = Str
            End If
        End Function

        ''' <summary>
        ''' Unlike the two-argument form, Str is only tested and never returned: non-empty gives
        ''' TrueStr, and empty or Nothing gives FalseStr.
        ''' </summary>
        Private Function IIIf(ByVal Str As String, ByVal TrueStr As String, ByVal FalseStr As String) As String
            If Str = "" Then
                IIIf = FalseStr
            Else
                IIIf = TrueStr
            End If
        End Function

    End Class
End Namespace
