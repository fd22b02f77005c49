''' <summary>
''' Serves the new-vote page with the same flow as the new-topic form. Page_Load builds one forum
''' configuration and rejects a bad or unresolved forum ID. Otherwise it calls ChkLogin and shows
''' either the collected messages or the ValviNixNewPost control, which appears here under the vote
''' captions. ChkLogin applies the same account, group and forum-flag rules as for topics and adds a
''' check on group field 13, so non-staff users need both fields 4 and 13 set to 1. All failures are
''' gathered rather than stopping at the first, and the shared configuration feeds the navigation,
''' header, top and footer controls whatever the outcome.
''' </summary>
Public Class ValviNixNewVote
	Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

   'This call is required by the Web Form Designer.
   <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

   End Sub

   Protected WithEvents MyValviNixHeader As Controls.ValviNixHeader
	Protected WithEvents MyValviNixTop As Controls.ValviNixTop
	Protected WithEvents MyValviNixForumNav As Controls.ValviNixForumNav
	Protected WithEvents MyValviNixNewPost As Controls.ValviNixNewPost
	Protected WithEvents MyValviNixMessage As Controls.ValviNixMessage
	Protected WithEvents MyValviNixFooter As Controls.ValviNixFooter

	'NOTE: The following placeholder declaration is required by the Web Form Designer.
	'Do not delete or move it.
	Private designerPlaceholderDeclaration As System.Object

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' Taken first so the footer's TotalTime covers the configuration build and ChkLogin.
		Dim _now As Date = Now
		' Both controls start hidden, and only the branch taken below turns one back on.
		MyValviNixMessage.Visible = False
		MyValviNixNewPost.Visible = False

		Dim ValviNixForumConfig As New IxneTro.ValviNixCheck.ForumConfig("发布新投票")
		MyValviNixForumNav.ForumConfig = ValviNixForumConfig
		' OrElse keeps the forum record from being read unless the requested ID is positive. A
		' record whose own ForumID is 0 or less still counts as a bad parameter.
		If ValviNixForumConfig.ForumID <= 0 OrElse ValviNixForumConfig.ValviNixForum.ForumID <= 0 Then
			Dim ValviNixMessages As New IxneTro.Components.ValviNixMessages
			Dim ValviNixMessage As New IxneTro.Components.ValviNixMessage
			ValviNixMessage.Message = "请指定正确的参数。"
			ValviNixMessages.Add(ValviNixMessage)
			MyValviNixMessage.Visible = True
			MyValviNixMessage.DataSource = ValviNixMessages
			MyValviNixForumNav.Stats = "错误消息"
			MyValviNixForumNav.PageType = 0
			ValviNixMessage = Nothing
			ValviNixMessages = Nothing
		Else
			'判断用户是否符合相关条件可以发表新主题，如不符合，将显示登陆注册窗口
			Dim ValviNixMessages As IxneTro.Components.ValviNixMessages = ChkLogin(ValviNixForumConfig)
			' Any nonzero count switches to the error view and lists every collected message.
			If ValviNixMessages.Count Then
				MyValviNixMessage.Visible = True
				MyValviNixMessage.DataSource = ValviNixMessages
				MyValviNixForumNav.Stats = "错误消息"
				MyValviNixForumNav.PageType = 0
			Else
				MyValviNixForumNav.PageType = 1
				MyValviNixForumNav.ForumID = ValviNixForumConfig.ForumID
				MyValviNixForumNav.Stats = "发布新投票"
				' This is the same posting control class the topic page uses; only the navigation
				' state and header text differ here.
				MyValviNixNewPost.Visible = True
				MyValviNixNewPost.ForumConfig = ValviNixForumConfig
			End If
			ValviNixMessages = Nothing
		End If

		' These assignments run on both the error and success paths.
		MyValviNixForumNav.WebSiteName = ValviNixForumConfig.CIxneTro.Default_Info(0)
		MyValviNixForumNav.NavPic = ValviNixForumConfig.ValviNixSkin.NomalPath & "ValviNixNav.Gif"

		MyValviNixMessage.ErrTemplate = ValviNixForumConfig.ValviNixSkin.Template & "ValviNixError.ascx"
		MyValviNixMessage.SucTemplate = ValviNixForumConfig.ValviNixSkin.Template & "ValviNixSuccess.ascx"
		MyValviNixMessage.ErrControls = "ValviNixError"
		MyValviNixMessage.SucControls = "ValviNixSuccess"

		MyValviNixHeader.ForumConfig = ValviNixForumConfig
		MyValviNixHeader.State = "发布新投票"

		MyValviNixTop.ForumConfig = ValviNixForumConfig

		MyValviNixFooter.Visible = True
		MyValviNixFooter.CopyRight = ValviNixForumConfig.CIxneTro.Default_Copyright
		' Only exactly 1 sets ShowTime; other values leave it unchanged.
		If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(16)) = 1 Then MyValviNixFooter.ShowTime = True
		' The elapsed time ends here and excludes the SQLQuery assignment and rendering.
		MyValviNixFooter.TotalTime = Now.Subtract(_now).TotalMilliseconds
		MyValviNixFooter.SQLQuery = ValviNixForumConfig.IIxneTroData.SQLQuery
	End Sub

	' 检查是否符合发布新投票的权限
	Private Function ChkLogin(ByVal ValviNixForumConfig As IxneTro.ValviNixCheck.ForumConfig) As IxneTro.Components.ValviNixMessages
		' Fields 0, 4 and 13 are always converted with CByte, and field 40 only when forum flag 4
		' is 1. Each field read must therefore hold a number from 0 to 255, and the string needs
		' at least 14 comma-separated fields.
		Dim UserGroupSettings() As String = Split(ValviNixForumConfig.ValviNixUser.UserGroupSetting, ",")
		' Every failing rule adds a message. Example: a logged-in non-staff user with field 0 = 1,
		' field 4 = 1 and field 13 = 0, on a forum with all flags 0, gets only the vote message,
		' so Count is 1 and voting is refused although topics would be allowed.
		Dim ValviNixMessages As New IxneTro.Components.ValviNixMessages
		Dim ValviNixMessage As IxneTro.Components.ValviNixMessage
		' Like the field 0 check, this runs outside the ForumID guard and adds the generic
		' no-permission text for any anonymous user.
		If ValviNixForumConfig.ValviNixUser.UserID <= 0 Then
			ValviNixMessage = New IxneTro.Components.ValviNixMessage
			ValviNixMessage.Message = "你没有在本论坛发布新主题的权限，请<a href=ValviNixLogin.aspx>登陆</a>或者和管理员联系。"
			ValviNixMessages.Add(ValviNixMessage)
		End If

		If CByte(UserGroupSettings(0)) = 0 Then
			ValviNixMessage = New IxneTro.Components.ValviNixMessage
			ValviNixMessage.Message = "你没有在本论坛浏览的权限，请<a href=ValviNixLogin.aspx>登陆</a>或者和管理员联系。"
			ValviNixMessages.Add(ValviNixMessage)
		End If

		' Page_Load reaches this only with a positive ForumID, so this block always runs on that
		' path.
		If ValviNixForumConfig.ForumID > 0 Then
			' Flags ValviNixForum(1) to (6) are read with CByte. Master, IsForumMaster and
			' SuperForumMaster skip flags 1, 2, 5 and 6 and group fields 4 and 13, but not
			' flags 3 and 4.
			If CByte(ValviNixForumConfig.ValviNixForum(1)) = 1 Then
				' Anonymous users are refused before the staff bypass is considered. Logged-in
				' non-staff users also need ValviNixChkForumUser to return true for this user and
				' forum.
				If ValviNixForumConfig.ValviNixUser.UserID <= 0 Then
					ValviNixMessage = New IxneTro.Components.ValviNixMessage
					ValviNixMessage.Message = "本论坛为认证论坛，请<a href=ValviNixLogin.aspx>登陆</a>并确认您的用户名已经得到管理员的认证后进入。"
					ValviNixMessages.Add(ValviNixMessage)
				Else
					If Not (ValviNixForumConfig.ValviNixUser.Master Or ValviNixForumConfig.ValviNixUser.IsForumMaster Or ValviNixForumConfig.ValviNixUser.SuperForumMaster) Then
						If Not ValviNixForumConfig.IIxneTroData.ValviNixChkForumUser(ValviNixForumConfig.ValviNixUser.UserID, ValviNixForumConfig.ForumID) Then
							ValviNixMessage = New IxneTro.Components.ValviNixMessage
							ValviNixMessage.Message = "本论坛为认证论坛，请<a href=ValviNixLogin.aspx>登陆</a>并确认您的用户名已经得到管理员的认证后进入。"
							ValviNixMessages.Add(ValviNixMessage)
						End If
					End If
				End If
			End If

			If CByte(ValviNixForumConfig.ValviNixForum(2)) = 1 Then
				If Not (ValviNixForumConfig.ValviNixUser.Master Or ValviNixForumConfig.ValviNixUser.IsForumMaster Or ValviNixForumConfig.ValviNixUser.SuperForumMaster) Then
					If Not ValviNixForumConfig.ValviNixUser.UserIsVIP Then
						ValviNixMessage = New IxneTro.Components.ValviNixMessage
						ValviNixMessage.Message = "本论坛为VIP论坛，请<a href=ValviNixLogin.aspx>登陆</a>并确认您的用户名已经得到管理员的认证后进入。"
						ValviNixMessages.Add(ValviNixMessage)
					End If
				End If
			End If

			' Flag 3 uses 0 for open. Any positive value refuses anonymous users, then 1 refuses
			' UserSex above 0 and any other positive value refuses UserSex 0.
			If CByte(ValviNixForumConfig.ValviNixForum(3)) > 0 Then
				If ValviNixForumConfig.ValviNixUser.UserID <= 0 Then
					ValviNixMessage = New IxneTro.Components.ValviNixMessage
					ValviNixMessage.Message = "本论坛不允许未登陆用户浏览，请<a href=ValviNixLogin.aspx>登陆</a>后进入。"
					ValviNixMessages.Add(ValviNixMessage)
				Else
					If CByte(ValviNixForumConfig.ValviNixForum(3)) = 1 Then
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

			If CByte(ValviNixForumConfig.ValviNixForum(4)) = 1 Then
				' Group field 40 must be exactly 1, with no staff exemption.
				If CByte(UserGroupSettings(40)) <> 1 Then
					ValviNixMessage = New IxneTro.Components.ValviNixMessage
					ValviNixMessage.Message = "你没有访问隐含论坛的权限，请联系管理员。"
					ValviNixMessages.Add(ValviNixMessage)
				End If
			End If

			If CByte(ValviNixForumConfig.ValviNixForum(5)) = 1 Then
				If Not (ValviNixForumConfig.ValviNixUser.Master Or ValviNixForumConfig.ValviNixUser.IsForumMaster Or ValviNixForumConfig.ValviNixUser.SuperForumMaster) Then
					ValviNixMessage = New IxneTro.Components.ValviNixMessage
					ValviNixMessage.Message = "本版面为版主会议室，你不是版主以上级别，请不要登陆本版面。"
					ValviNixMessages.Add(ValviNixMessage)
				End If
			End If

			If CByte(ValviNixForumConfig.ValviNixForum(6)) = 1 Then
				If Not (ValviNixForumConfig.ValviNixUser.Master Or ValviNixForumConfig.ValviNixUser.IsForumMaster Or ValviNixForumConfig.ValviNixUser.SuperForumMaster) Then
					ValviNixMessage = New IxneTro.Components.ValviNixMessage
					ValviNixMessage.Message = "本版面已锁定，不允许访问。"
					ValviNixMessages.Add(ValviNixMessage)
				End If
			End If

			' Field 4 is the general right to start a topic, and voting also requires it.
			If CByte(UserGroupSettings(4)) <> 1 Then
				If Not (ValviNixForumConfig.ValviNixUser.Master Or ValviNixForumConfig.ValviNixUser.IsForumMaster Or ValviNixForumConfig.ValviNixUser.SuperForumMaster) Then
					ValviNixMessage = New IxneTro.Components.ValviNixMessage
					ValviNixMessage.Message = "你在本版面没有发布新主题的权限，请<a href=ValviNixLogin.aspx>登陆</a>或者联系管理员。"
					ValviNixMessages.Add(ValviNixMessage)
				End If
			End If

			' Field 13 is the vote-specific right, checked in addition to field 4. Both checks can
			' fail together and add two messages.
			If CByte(UserGroupSettings(13)) <> 1 Then
				If Not (ValviNixForumConfig.ValviNixUser.Master Or ValviNixForumConfig.ValviNixUser.IsForumMaster Or ValviNixForumConfig.ValviNixUser.SuperForumMaster) Then
					ValviNixMessage = New IxneTro.Components.ValviNixMessage
					ValviNixMessage.Message = "你在本版面没有发布新投票的权限，请<a href=ValviNixLogin.aspx>登陆</a>或者联系管理员。"
					ValviNixMessages.Add(ValviNixMessage)
				End If
			End If
		End If
		' An empty collection lets the vote form show.
		Return ValviNixMessages
	End Function
End Class
