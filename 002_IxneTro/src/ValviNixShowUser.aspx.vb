' Shows a member's profile when the query names a user and the viewer's group may view profiles.
' Both checks run before any lookup, and then the data layer confirms the name exists. Any failure
' sends the collected messages to the message control instead. The page frame and footer timing
' are set up on every path.
Imports IxneTro.Components
Public Class ValviNixShowUser
	Inherits System.Web.UI.Page

#Region " Web 窗体设计器生成的代码 "

	'该调用是 Web 窗体设计器所必需的。
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub
	Protected WithEvents MyValviNixHeader As IxneTro.Controls.ValviNixHeader
	Protected WithEvents MyValviNixTop As IxneTro.Controls.ValviNixTop
	Protected WithEvents MyValviNixForumNav As IxneTro.Controls.ValviNixForumNav
	Protected WithEvents MyValviNixShowUser As IxneTro.Controls.ValviNixShowUser
	Protected WithEvents MyValviNixMessage As IxneTro.Controls.ValviNixMessage
	Protected WithEvents MyValviNixFooter As IxneTro.Controls.ValviNixFooter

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
		' Timer gives seconds since midnight; the footer receives the difference in milliseconds.
		Dim BeginTime As Double = Timer
		Me.MyValviNixMessage.Visible = False
		Me.MyValviNixShowUser.Visible = False
		' The name is HTML-encoded wherever it is echoed into the page title and navigation text.
		Dim ValviNixForumConfig As New IxneTro.ValviNixCheck.ForumConfig("查看" & Server.HtmlEncode(Request.QueryString("UserName")) & "的个人资料")
		Me.MyValviNixForumNav.WebSiteName = ValviNixForumConfig.CIxneTro.Default_Info(0)
		Me.MyValviNixForumNav.ForumConfig = ValviNixForumConfig
		Me.MyValviNixForumNav.NavPic = ValviNixForumConfig.ValviNixSkin.NomalPath & "ValviNixNav.Gif"
		Me.MyValviNixForumNav.Stats = "查看" & Server.HtmlEncode(Request.QueryString("UserName")) & "的个人资料"
		Me.MyValviNixMessage.ErrTemplate = ValviNixForumConfig.ValviNixSkin.Template & "ValviNixError.ascx"
		Me.MyValviNixMessage.SucTemplate = ValviNixForumConfig.ValviNixSkin.Template & "ValviNixSuccess.ascx"
		Me.MyValviNixMessage.ErrControls = "ValviNixError"
		Me.MyValviNixMessage.SucControls = "ValviNixSuccess"

		' UserGroupSetting is a comma-separated list whose item 1 must be "1" for profile viewing,
		' so "0,1,0" allows it and "0,0,0" does not.
		Dim ValviNixGroupSetting() As String = Split(ValviNixForumConfig.ValviNixUser.UserGroupSetting, ",")
		Dim Err As Boolean = False
		Dim ValviNixMessages As New ValviNixMessages
		Dim ValviNixMessage As ValviNixMessage
		If Request.QueryString("UserName") = "" Then
			Err = True
			ValviNixMessage = New ValviNixMessage
			ValviNixMessage.Message = "请选择你要查询的用户"
			ValviNixMessages.Add(ValviNixMessage)
		End If

		' This runs even when UserName was empty, so both messages can appear together.
		If CByte(ValviNixGroupSetting(1)) <> 1 Then
			Err = True
			ValviNixMessage = New ValviNixMessage
			ValviNixMessage.Message = "你没有权限查看会员的资料。"
			ValviNixMessages.Add(ValviNixMessage)
		End If

		If Err = False Then
			' A False result is treated as the name existing; only then is the profile control
			' shown.
			If ValviNixForumConfig.IIxneTroData.ValviNixChkUserVoid(Request.QueryString("UserName"), "", 0) = False Then
				Me.MyValviNixShowUser.Visible = True
				Me.MyValviNixShowUser.ForumConfig = ValviNixForumConfig
				' Single quotes are removed from the name handed to the profile control.
				Me.MyValviNixShowUser.UserName = Request.QueryString("UserName").Replace("'", "")
			Else
				Err = True
				ValviNixMessage = New ValviNixMessage
				ValviNixMessage.Message = "论坛上没有你要找的用户。"
				ValviNixMessages.Add(ValviNixMessage)
			End If
		End If


		If Err = True Then
			Me.MyValviNixMessage.Visible = True
			Me.MyValviNixMessage.DataSource = ValviNixMessages
		End If

		ValviNixMessage = Nothing
		ValviNixMessages = Nothing
		Me.MyValviNixHeader.ForumConfig = ValviNixForumConfig
		Me.MyValviNixHeader.State = "浏览个人资料"
		Me.MyValviNixTop.ForumConfig = ValviNixForumConfig
		Me.MyValviNixFooter.Visible = True
		Me.MyValviNixFooter.CopyRight = ValviNixForumConfig.CIxneTro.Default_Copyright
		If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(16)) = 1 Then
			Me.MyValviNixFooter.ShowTime = True
		End If

		Dim EndTime As Double = Timer
		' Elapsed seconds times 1000, rounded to five decimals before conversion: 0.0123 seconds
		' becomes 12.3.
		Me.MyValviNixFooter.TotalTime = CSng(FormatNumber((EndTime - BeginTime) * 1000, 5, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))

		Me.MyValviNixFooter.SQLQuery = ValviNixForumConfig.IIxneTroData.SQLQuery
		ValviNixForumConfig = Nothing
	End Sub

End Class
