' Renders one forum topic page. A ForumConfig built from the request drives every child control,
' and ChkLogin turns board rules into a list of messages. Page_Load then either adds validation
' failures to that list or loads the topic and its page of replies. Query and form values are
' checked in order (topic, optional reply, page number), and every failure is collected before
' anything is shown. Whichever branch runs, the header, top bar, message templates and footer are
' set up at the end, and the footer gets the time elapsed since the load started.
Imports IxneTro.Components
''' <summary>
''' Shows one topic and its replies after board access checks. Every failure renders messages
''' through MyValviNixMessage instead of the post view.
''' </summary>
Public Class ValviNixShowPost
	Inherits System.Web.UI.Page

#Region " Web 窗体设计器生成的代码 "

	'该调用是 Web 窗体设计器所必需的。
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub
	Protected WithEvents MyValviNixHeader As IxneTro.Controls.ValviNixHeader
	Protected WithEvents MyValviNixTop As IxneTro.Controls.ValviNixTop
	Protected WithEvents MyValviNixShowPost As IxneTro.Controls.ValviNixShowPost
	Protected WithEvents MyValviNixMessage As IxneTro.Controls.ValviNixMessage
	Protected WithEvents MyValviNixForumNav As IxneTro.Controls.ValviNixForumNav
	Protected WithEvents MyValviNixFooter As IxneTro.Controls.ValviNixFooter
	Protected WithEvents MyValviNixNewPost As IxneTro.Controls.ValviNixNewPost
	Protected WithEvents MyValviNixPostControls As IxneTro.Controls.ValviNixPostControls

	'注意: 以下的占位符声明是 Web 窗体设计器所必需的。
	'不要删除或移动它。
	Private designerPlaceholderDeclaration As System.Object

	Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: 该方法调用是 Web 窗体设计器所必需的
		'不要使用代码编辑器修改它。
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' Timestamp taken at load start; the footer's TotalTime at the end subtracts it to get
		' elapsed milliseconds.
		Dim EndTime As Date = Now()

		' Every content control starts hidden and each branch switches on only what it needs, so a
		' failed check shows just the message control plus the common page frame.
		Me.MyValviNixMessage.Visible = False
		Me.MyValviNixShowPost.Visible = False
		Me.MyValviNixNewPost.Visible = False
		Me.MyValviNixPostControls.Visible = False
		Dim Err As Boolean = False
		Dim Page As Integer = 1


		' The config is built first because the navigation, header, top bar, message templates and
		' footer all read from it, and ForumID, the current user and the data layer used below all
		' come from it.
		Dim ValviNixForumConfig As New IxneTro.ValviNixCheck.ForumConfig("浏览帖子")
		Me.MyValviNixForumNav.ForumConfig = ValviNixForumConfig
		Me.MyValviNixForumNav.WebSiteName = ValviNixForumConfig.CIxneTro.Default_Info(0)

		' A non-positive ForumID stops here with a parameter message and PageType 0; no permission
		' check or topic lookup is attempted.
		If ValviNixForumConfig.ForumID <= 0 Then
			Dim ValviNixMessages As New ValviNixMessages
			Dim ValviNixMessage As New ValviNixMessage
			ValviNixMessage.Message = "请指定正确的参数。"
			ValviNixMessages.Add(ValviNixMessage)
			Me.MyValviNixMessage.Visible = True
			Me.MyValviNixMessage.DataSource = ValviNixMessages
			Me.MyValviNixForumNav.Stats = "错误消息"
			Me.MyValviNixForumNav.PageType = 0
			ValviNixMessage = Nothing
			ValviNixMessages = Nothing
		ElseIf ValviNixForumConfig.ForumID = 0 Then
			Dim ValviNixMessages As New ValviNixMessages
			Dim ValviNixMessage As New ValviNixMessage
			ValviNixMessage.Message = "没有找到这个版面，请指定正确的参数。"
			ValviNixMessages.Add(ValviNixMessage)
			Me.MyValviNixMessage.Visible = True
			Me.MyValviNixMessage.DataSource = ValviNixMessages
			Me.MyValviNixForumNav.Stats = "错误消息"
			Me.MyValviNixForumNav.PageType = 0
			ValviNixMessage = Nothing
			ValviNixMessages = Nothing
		Else

			' PageType 1 is set before the access checks, so the navigation shows the board
			' context even when those checks fail.
			Me.MyValviNixForumNav.ForumID = ValviNixForumConfig.ForumID
			Me.MyValviNixForumNav.PageType = 1
			'检查用户权限
			Dim ValviNixMessages As ValviNixMessages = ChkLogin(ValviNixForumConfig)
			' ChkLogin returns one message per failed rule, and any message blocks the topic; when
			' the list is empty, it is reused to collect the validation messages below.
			If ValviNixMessages.Count > 0 Then
				Me.MyValviNixMessage.Visible = True
				Me.MyValviNixMessage.DataSource = ValviNixMessages
				Me.MyValviNixForumNav.Stats = "错误消息"
			Else
				Dim ValviNixPostID As Integer = 0
				Dim ValviNixReplyID As Integer = 0
				Dim ValviNixMessage As ValviNixMessage

				' A missing TopicID comes back as Nothing, which VB compares equal to "", so an
				' absent value and an empty value both take this branch.
				If Request.QueryString("TopicID") = "" Then
					Err = True
					ValviNixMessage = New ValviNixMessage
					ValviNixMessage.Message = "请指定正确的帖子ID。"
					ValviNixMessages.Add(ValviNixMessage)
				Else
					If ValviNixForumConfig.ValviNixIsInteger(Request.QueryString("TopicID")) = False Then
						Err = True
						ValviNixMessage = New ValviNixMessage
						ValviNixMessage.Message = "请指定正确的帖子ID。"
						ValviNixMessages.Add(ValviNixMessage)
					Else
						ValviNixPostID = CInt(Request.QueryString("TopicID"))
					End If
				End If
				' AndAlso keeps CDbl from running on non-numeric text. Any value numerically equal
				' to 1, such as "1" or "1.0", selects single-reply mode, which then requires a
				' ReplyID and leaves the post controls hidden.
				If IsNumeric(Request.QueryString("SkinType")) AndAlso CDbl(Request.QueryString("SkinType")) = 1 Then
					If Request.QueryString("ReplyID") = "" Then
						Err = True
						ValviNixMessage = New ValviNixMessage
						ValviNixMessage.Message = "请指定正确的帖子ID。"
						ValviNixMessages.Add(ValviNixMessage)
					Else
						If ValviNixForumConfig.ValviNixIsInteger(Request.QueryString("ReplyID")) = False Then
							Err = True
							ValviNixMessage = New ValviNixMessage
							ValviNixMessage.Message = "请指定正确的帖子ID。"
							ValviNixMessages.Add(ValviNixMessage)
						Else
							ValviNixReplyID = CInt(Request.QueryString("ReplyID"))
						End If
					End If
				Else
					' In normal topic mode ReplyID stays 0 and the post toolbar is shown; it is
					' hidden again if a later check fails.
					Me.MyValviNixPostControls.Visible = True
					Me.MyValviNixPostControls.ForumConfig = ValviNixForumConfig
				End If
				' A posted Page field takes priority over the query string, and an invalid value
				' falls back to 1 instead of raising an error. A form Page of "abc" with query
				' Page=3 gives 1, while an empty form field with query Page=3 gives 3.
				If Request.Form("Page") = "" Then
					If Request.QueryString("Page") = "" Then
						Page = 1
					Else
						If ValviNixForumConfig.ValviNixIsInteger(Request.QueryString("Page")) = False Then
							Page = 1
						Else
							Page = CInt(Request.QueryString("Page"))
						End If
					End If
				Else
					If ValviNixForumConfig.ValviNixIsInteger(Request.Form("Page")) = False Then
						Page = 1
					Else
						Page = CInt(Request.Form("Page"))
					End If
				End If
				' Errors are collected rather than returned early, so a request with both a bad
				' TopicID and a bad ReplyID shows both messages.
				If Err = True Then
					Me.MyValviNixPostControls.Visible = False
					Me.MyValviNixMessage.Visible = True
					Me.MyValviNixMessage.DataSource = ValviNixMessages
					Me.MyValviNixForumNav.Stats = "错误消息"
				Else
					'开始读取信息
					Dim ValviNixTopicList As Components.ValviNixTopicList
					ValviNixTopicList = ValviNixForumConfig.IIxneTroData.ValviNixGetSingerTopic(ValviNixPostID)
					' A TopicID of 0 in the loaded record is how a missing topic is detected here.
					If ValviNixTopicList.TopicID = 0 Then
						Err = True
						ValviNixMessage = New ValviNixMessage
						ValviNixMessage.Message = "该帖子可能已经被锁定或者已经被管理员删除。"
						ValviNixMessages.Add(ValviNixMessage)
						Me.MyValviNixPostControls.Visible = False
						Me.MyValviNixMessage.Visible = True
						Me.MyValviNixMessage.DataSource = ValviNixMessages
						Me.MyValviNixForumNav.Stats = "错误消息"
					Else
						Me.MyValviNixShowPost.Visible = True
						Me.MyValviNixShowPost.ForumConfig = ValviNixForumConfig
						' The title is decorated before it goes to the post view, the toolbar and
						' the header state, so all three show the same encoded, colored text.
						ValviNixTopicList.Title = ValviNix_TopicType(ValviNixForumConfig, ValviNixTopicList.Title, ValviNixTopicList.TopicType)
						Me.MyValviNixShowPost.Topic = ValviNixTopicList
						' The reply page is fetched using the topic's own PostTable, the requested
						' page, the page size from ValviNixForum(11), the board setting and the
						' current user; ReplyID is 0 unless single-reply mode was chosen.
						Dim ValviNixShowPostGroups As ValviNixShowPostGroups = ValviNixForumConfig.IIxneTroData.ValviNixShowPostList(ValviNixForumConfig.ForumID, ValviNixPostID, ValviNixReplyID, ValviNixTopicList.PostTable, Page, CInt(ValviNixForumConfig.ValviNixForum(11)), ValviNixForumConfig.ValviNixForum.Forum_Setting, 0, ValviNixForumConfig.ValviNixUser)
						Me.MyValviNixShowPost.DataSource = ValviNixShowPostGroups
						Me.MyValviNixPostControls.Topic = ValviNixTopicList
						Me.MyValviNixHeader.State = ValviNixTopicList.Title
						' Only signed-in users (UserID above 0) get the reply form.
						If ValviNixForumConfig.ValviNixUser.UserID > 0 Then
							Me.MyValviNixNewPost.Visible = True
							Me.MyValviNixNewPost.ForumConfig = ValviNixForumConfig
						End If
					End If
				End If
			End If
		End If
		' These settings run on every path, error or not, so the page frame always renders with
		' the current skin's message templates.
		Me.MyValviNixHeader.ForumConfig = ValviNixForumConfig
		Me.MyValviNixTop.ForumConfig = ValviNixForumConfig
		Me.MyValviNixMessage.ErrTemplate = ValviNixForumConfig.ValviNixSkin.Template & "ValviNixError.ascx"
		Me.MyValviNixMessage.SucTemplate = ValviNixForumConfig.ValviNixSkin.Template & "ValviNixSuccess.ascx"
		Me.MyValviNixMessage.ErrControls = "ValviNixError"
		Me.MyValviNixMessage.SucControls = "ValviNixSuccess"
		Me.MyValviNixFooter.Visible = True
		Me.MyValviNixFooter.CopyRight = ValviNixForumConfig.CIxneTro.Default_Copyright
		' Default_Setting(16) equal to 1 turns on the elapsed-time display; otherwise ShowTime
		' keeps the control's default.
		If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(16)) = 1 Then
			Me.MyValviNixFooter.ShowTime = True
		End If

		' Elapsed milliseconds since load start: a load that took 0.35 seconds gives 350.
		Me.MyValviNixFooter.TotalTime = CType(Now.Subtract(EndTime).TotalMilliseconds, Single)
		Me.MyValviNixFooter.SQLQuery = ValviNixForumConfig.IIxneTroData.SQLQuery
		ValviNixForumConfig = Nothing
	End Sub
	''' <summary>
	''' Applies the site and board visibility rules in sequence without stopping at the first
	''' failure, so one request can collect several messages, and an empty list means access is
	''' allowed. Signed-in users with Master, IsForumMaster or SuperForumMaster set pass the
	''' certified, VIP, meeting-room and locked checks. They still face the sign-in, gender and
	''' hidden-board rules.
	''' </summary>
	Private Function ChkLogin(ByVal ValviNixForumConfig As IxneTro.ValviNixCheck.ForumConfig) As IxneTro.Components.ValviNixMessages
		Dim ValviNixMessages As New ValviNixMessages
		Dim ValviNixMessage As ValviNixMessage
		Dim ValviNixForumSetting(40) As String
		' The array is replaced by the site-wide Default_Setting, so indexes 0 and 40 below are
		' site settings, not board ones.
		ValviNixForumSetting = ValviNixForumConfig.CIxneTro.Default_Setting

		' A site setting 0 of 0 blocks everyone, including signed-in users; the board checks still
		' run and can add more messages.
		If CByte(ValviNixForumSetting(0)) = 0 Then
			ValviNixMessage = New ValviNixMessage
			ValviNixMessage.Message = "你没有在本论坛浏览的权限，请<a href=ValviNixLogin.aspx>登陆</a>或者和管理员联系。"
			ValviNixMessages.Add(ValviNixMessage)
		End If

		If ValviNixForumConfig.ForumID > 0 Then
			' Certified board: a guest always fails. A signed-in user without one of the three
			' manager flags must also pass ValviNixChkForumUser for this board.
			If CByte(ValviNixForumConfig.ValviNixForum(1)) = 1 Then
				If ValviNixForumConfig.ValviNixUser.UserID <= 0 Then
					ValviNixMessage = New ValviNixMessage
					ValviNixMessage.Message = "本论坛为认证论坛，请<a href=ValviNixLogin.aspx>登陆</a>并确认您的用户名已经得到管理员的认证后进入。"
					ValviNixMessages.Add(ValviNixMessage)
				ElseIf ValviNixForumConfig.ValviNixUser.Master = False And ValviNixForumConfig.ValviNixUser.IsForumMaster = False And ValviNixForumConfig.ValviNixUser.SuperForumMaster = False Then
					If ValviNixForumConfig.IIxneTroData.ValviNixChkForumUser(ValviNixForumConfig.ValviNixUser.UserID, ValviNixForumConfig.ForumID) = False Then
						ValviNixMessage = New ValviNixMessage
						ValviNixMessage.Message = "本论坛为认证论坛，请<a href=ValviNixLogin.aspx>登陆</a>并确认您的用户名已经得到管理员的认证后进入。"
						ValviNixMessages.Add(ValviNixMessage)
					End If
				End If
			End If
			' VIP board: a manager flag or UserIsVIP passes; a guest has neither and fails.
			If CByte(ValviNixForumConfig.ValviNixForum(2)) = 1 Then
				If ValviNixForumConfig.ValviNixUser.Master = False And ValviNixForumConfig.ValviNixUser.IsForumMaster = False And ValviNixForumConfig.ValviNixUser.SuperForumMaster = False Then
					If ValviNixForumConfig.ValviNixUser.UserIsVIP = False Then
						ValviNixMessage = New ValviNixMessage
						ValviNixMessage.Message = "本论坛为VIP论坛，请<a href=ValviNixLogin.aspx>登陆</a>并确认您的用户名已经得到管理员的认证后进入。"
						ValviNixMessages.Add(ValviNixMessage)
					End If
				End If
			End If
			' A value above 0 requires sign-in. A value of 1 then rejects UserSex above 0, and 2
			' rejects UserSex 0. Values above 2 only require sign-in.
			If CByte(ValviNixForumConfig.ValviNixForum(3)) > 0 Then
				If ValviNixForumConfig.ValviNixUser.UserID <= 0 Then
					ValviNixMessage = New ValviNixMessage
					ValviNixMessage.Message = "本论坛不允许未登陆用户浏览，请<a href=ValviNixLogin.aspx>登陆</a>后进入。"
					ValviNixMessages.Add(ValviNixMessage)
				ElseIf CByte(ValviNixForumConfig.ValviNixForum(3)) = 1 Then
					If ValviNixForumConfig.ValviNixUser.UserSex > 0 Then
						ValviNixMessage = New ValviNixMessage
						ValviNixMessage.Message = "你是女生，本论坛只允许男生访问。"
						ValviNixMessages.Add(ValviNixMessage)
					End If
				ElseIf CByte(ValviNixForumConfig.ValviNixForum(3)) = 2 Then
					If ValviNixForumConfig.ValviNixUser.UserSex = 0 Then
						ValviNixMessage = New ValviNixMessage
						ValviNixMessage.Message = "你是男生，本论坛只允许女生访问。"
						ValviNixMessages.Add(ValviNixMessage)
					End If
				End If
			End If
			' A hidden board is reachable only when site setting 40 is 1; the user's role is not
			' consulted.
			If CByte(ValviNixForumConfig.ValviNixForum(4)) = 1 Then
				If CByte(ValviNixForumSetting(40)) <> 1 Then
					ValviNixMessage = New ValviNixMessage
					ValviNixMessage.Message = "你没有访问隐含论坛的权限，请联系管理员。"
					ValviNixMessages.Add(ValviNixMessage)
				End If
			End If
			' Boards with flag 5 or 6 set to 1 admit only users with a manager flag.
			If CByte(ValviNixForumConfig.ValviNixForum(5)) = 1 Then
				If ValviNixForumConfig.ValviNixUser.Master = False And ValviNixForumConfig.ValviNixUser.IsForumMaster = False And ValviNixForumConfig.ValviNixUser.SuperForumMaster = False Then
					ValviNixMessage = New ValviNixMessage
					ValviNixMessage.Message = "本版面为版主会议室，你不是版主以上级别，请不要登陆本版面。"
					ValviNixMessages.Add(ValviNixMessage)
				End If
			End If
			If CByte(ValviNixForumConfig.ValviNixForum(6)) = 1 Then
				If ValviNixForumConfig.ValviNixUser.Master = False And ValviNixForumConfig.ValviNixUser.IsForumMaster = False And ValviNixForumConfig.ValviNixUser.SuperForumMaster = False Then
					ValviNixMessage = New ValviNixMessage
					ValviNixMessage.Message = "本版面已锁定，不允许访问。"
					ValviNixMessages.Add(ValviNixMessage)
				End If
			End If
		End If
		Return ValviNixMessages
	End Function
	''' <summary>
	''' Encodes the title first so its own text cannot add markup. It then wraps the title in a
	''' color for TopicType 1 (red), 2 (blue) or 3 (green); any other type returns the encoded text
	''' unwrapped.
	''' </summary>
	Private Function ValviNix_TopicType(ByVal ValviNixForumConfig As IxneTro.ValviNixCheck.ForumConfig, ByVal Title As String, ByVal TopicType As Byte) As String
		Select Case TopicType
			Case 1
				Title = "<font color=red>" & ValviNixForumConfig.HTMLEncode(Title) & "</font>"
			Case 2
				Title = "<font color=blue>" & ValviNixForumConfig.HTMLEncode(Title) & "</font>"
			Case 3
				Title = "<font color=green>" & ValviNixForumConfig.HTMLEncode(Title) & "</font>"
			Case Else
				Title = ValviNixForumConfig.HTMLEncode(Title)
		End Select
		Return Title
	End Function
End Class
