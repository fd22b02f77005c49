Public Class ValviNixNewPost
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
		' The start time is taken before any work so that the footer can report elapsed
		' milliseconds later on.
		Dim _now As Date = Now
		' Both content controls start hidden. The branches below switch on exactly one of them:
		' the message control on any failure, the posting control only on success.
		MyValviNixMessage.Visible = False
		MyValviNixNewPost.Visible = False

		Dim ValviNixForumConfig As New IxneTro.ValviNixCheck.ForumConfig("发布新帖")
		MyValviNixForumNav.ForumConfig = ValviNixForumConfig
		' Because OrElse short-circuits, the forum record's own ForumID is read only when the
		' requested ForumID is positive. A positive ID whose record has a ForumID of 0 or less
		' also lands in this error branch.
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
			' Count is an Integer used as a condition, so any nonzero count means at least one
			' check failed. Every message collected is shown, not just the first.
			If ValviNixMessages.Count Then
				MyValviNixMessage.Visible = True
				MyValviNixMessage.DataSource = ValviNixMessages
				MyValviNixForumNav.Stats = "错误消息"
				MyValviNixForumNav.PageType = 0
			Else
				MyValviNixForumNav.PageType = 1
				MyValviNixForumNav.ForumID = ValviNixForumConfig.ForumID
				MyValviNixForumNav.Stats = "发表新帖"
				MyValviNixNewPost.Visible = True
				MyValviNixNewPost.ForumConfig = ValviNixForumConfig
			End If
			ValviNixMessages = Nothing
		End If

		' This code runs after both branches, so error pages also get the site name, skin paths,
		' header, top bar and footer.
		MyValviNixForumNav.WebSiteName = ValviNixForumConfig.CIxneTro.Default_Info(0)
		MyValviNixForumNav.NavPic = ValviNixForumConfig.ValviNixSkin.NomalPath & "ValviNixNav.Gif"

		MyValviNixMessage.ErrTemplate = ValviNixForumConfig.ValviNixSkin.Template & "ValviNixError.ascx"
		MyValviNixMessage.SucTemplate = ValviNixForumConfig.ValviNixSkin.Template & "ValviNixSuccess.ascx"
		MyValviNixMessage.ErrControls = "ValviNixError"
		MyValviNixMessage.SucControls = "ValviNixSuccess"

		MyValviNixHeader.ForumConfig = ValviNixForumConfig
		MyValviNixHeader.State = "发布新主题"

		MyValviNixTop.ForumConfig = ValviNixForumConfig

		MyValviNixFooter.Visible = True
		MyValviNixFooter.CopyRight = ValviNixForumConfig.CIxneTro.Default_Copyright
		' Only a setting of exactly 1 turns ShowTime on. Any other value leaves the control's
		' ShowTime as it was rather than forcing it off.
		If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(16)) = 1 Then MyValviNixFooter.ShowTime = True
		' The measured time stops here, so assigning SQLQuery and rendering the controls are not
		' counted.
		MyValviNixFooter.TotalTime = Now.Subtract(_now).TotalMilliseconds
		MyValviNixFooter.SQLQuery = ValviNixForumConfig.IIxneTroData.SQLQuery
	End Sub

	' 检查是否符合发布新主题的权限
	Private Function ChkLogin(ByVal ValviNixForumConfig As IxneTro.ValviNixCheck.ForumConfig) As IxneTro.Components.ValviNixMessages
		' Group fields are read by position with CByte, so each field read must be a whole number
		' from 0 to 255 or the conversion throws. Fields 0 and 4 are always read; field 40 is read
		' only when forum flag 4 is 1.
		Dim UserGroupSettings() As String = Split(ValviNixForumConfig.ValviNixUser.UserGroupSetting, ",")

		' Each failed rule appends its own message and no check returns early. Example: a
		' logged-in user without any of the three staff flags, who is not VIP, has group field 0 =
		' 1 and field 4 = 0, on a forum with flag 2 = 1 and other flags 0. That user gets the VIP
		' message and the no-topic-right message, so Count is 2.
		Dim ValviNixMessages As New IxneTro.Components.ValviNixMessages
		Dim ValviNixMessage As IxneTro.Components.ValviNixMessage
		' This check and the field 0 check sit outside the ForumID guard, so they apply to every
		' call.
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

		' Page_Load calls this only after ForumID passed its positive test, so on that path this
		' block always runs.
		If ValviNixForumConfig.ForumID > 0 Then
			' ValviNixForum(1) to (6) are board flags read with CByte. Master, IsForumMaster
			' and SuperForumMaster bypass flags 1, 2, 5 and 6 and group field 4, but not flags
			' 3 and 4.
			If CByte(ValviNixForumConfig.ValviNixForum(1)) = 1 Then
				' An anonymous user fails flag 1 whatever their rank. The staff bypass applies
				' only after login. Logged-in non-staff users must also pass ValviNixChkForumUser
				' for this user and forum.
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

			' A flag 3 value of 0 means no restriction. Any positive value first rejects anonymous
			' users. For logged-in users, a value of 1 rejects a UserSex above 0, and any other
			' positive value rejects a UserSex of 0.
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
				' Field 40 of the group settings must be exactly 1. Users with the staff flags get
				' no exemption here.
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

			' Field 4 of the group settings is the right to start a topic. Users with any of the
			' three staff flags pass without it.
			If CByte(UserGroupSettings(4)) <> 1 Then
				If Not (ValviNixForumConfig.ValviNixUser.Master Or ValviNixForumConfig.ValviNixUser.IsForumMaster Or ValviNixForumConfig.ValviNixUser.SuperForumMaster) Then
					ValviNixMessage = New IxneTro.Components.ValviNixMessage
					ValviNixMessage.Message = "你在本版面没有发布新主题的权限，请<a href=ValviNixLogin.aspx>登陆</a>或者联系管理员。"
					ValviNixMessages.Add(ValviNixMessage)
				End If
			End If
		End If
		' An empty collection means the user may post, and the caller decides on the count alone.
		Return ValviNixMessages
	End Function
End Class
