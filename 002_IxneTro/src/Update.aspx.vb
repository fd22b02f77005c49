''' <summary>
''' ValviNix_Update 的摘要说明。
''' </summary>
Public Class ValviNix_Update
	Inherits System.Web.UI.Page

#Region " Web 窗体设计器生成的代码 "

	'该调用是 Web 窗体设计器所必需的。
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub
	Protected WithEvents MyValviNixUpdate As IxneTro.Controls.ValviNixUpdate
	Protected WithEvents MyValviNixUpdatePost As IxneTro.Controls.ValviNixUpdatePost
	Protected WithEvents MyValviNixUpdateUBB As IxneTro.Controls.ValviNixUpdateUBB
	Protected WithEvents MyValviNixUpdateUserPost As IxneTro.Controls.ValviNixUpdateUserPost
	Protected WithEvents MyValviNixUpdateUserGrade As IxneTro.Controls.ValviNixUpdateUserGrade
	Protected WithEvents MyValviNixUpdateUserMoney As IxneTro.Controls.ValviNixUpdateUserMoney

	'以下占位符声明是 Web 窗体设计器所必需的。
	Private designerPlaceholderDeclaration As System.Object

	''' <summary>
	''' Init runs before Load, so the designer setup in InitializeComponent is done before Page_Load
	''' reads any control.
	''' </summary>
	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: Web 窗体设计器要求此方法调用。不要使用代码编辑器修改它。
		InitializeComponent()
	End Sub

#End Region

	''' <summary>
	''' Shows the controls for the next maintenance step, for administrators only.
	''' </summary>
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' A past expiry time plus no-cache make the browser fetch each step fresh instead of
		' showing a cached page.
		Response.Expires = -1
		Response.ExpiresAbsolute = Now()
		Response.CacheControl = "no-cache"

		' Every control starts hidden, so only the ones chosen below appear.
		MyValviNixUpdate.Visible = False
		MyValviNixUpdatePost.Visible = False
		MyValviNixUpdateUBB.Visible = False
		MyValviNixUpdateUserPost.Visible = False
		MyValviNixUpdateUserGrade.Visible = False
		MyValviNixUpdateUserMoney.Visible = False

		' One config object is built per request and passed to every control that is shown.
		Dim thisForumConfig As New IxneTro.ValviNixCheck.ForumConfig("未知")
		' Both tests must pass: the user is flagged Master, and ValviNixChkMaster accepts this
		' page's path with single quotes stripped and trimmed. Because Or does not short-circuit,
		' ValviNixChkMaster runs even when Master is False. On failure the request goes to the
		' message page with MessageType=0 and ErrType=1.
		If (thisForumConfig.ValviNixUser.Master = False) Or (thisForumConfig.IIxneTroData.ValviNixChkMaster(Request.CurrentExecutionFilePath.ToString.Replace("'", "").Trim) = False) Then
			Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrType=1")
		Else
			' Only "UpdateUser" picks the user controls; any other or missing ActionType picks the
			' post, UBB and general update controls.
			Dim ActionType As String = Request.QueryString("ActionType")
			If ActionType = "UpdateUser" Then
				Dim UserReAction As String = Request.QueryString("ReAction")
				If UserReAction = "UserPost" Then
					' A named ReAction shows just that one control, continuing from the previous
					' batch's EndID.
					MyValviNixUpdateUserPost.Visible = True
					' The next batch resumes after the one just finished: EndID 200 gives
					' DBeginID 201.
					MyValviNixUpdateUserPost.DBeginID = CInt(Request.QueryString("EndID")) + 1
					MyValviNixUpdateUserPost.ForumConfig = thisForumConfig
				ElseIf UserReAction = "UserGrade" Then
					MyValviNixUpdateUserGrade.Visible = True
					MyValviNixUpdateUserGrade.DBeginID = CInt(Request.QueryString("EndID")) + 1
					MyValviNixUpdateUserGrade.ForumConfig = thisForumConfig
				ElseIf UserReAction = "UserMoney" Then
					MyValviNixUpdateUserMoney.Visible = True
					MyValviNixUpdateUserMoney.DBeginID = CInt(Request.QueryString("EndID")) + 1
					MyValviNixUpdateUserMoney.ForumConfig = thisForumConfig
				Else
					' With no known ReAction all three user controls appear together, and DBeginID
					' is left unset, so each control keeps its own starting value.
					MyValviNixUpdateUserPost.Visible = True
					MyValviNixUpdateUserGrade.Visible = True
					MyValviNixUpdateUserMoney.Visible = True
					MyValviNixUpdateUserPost.ForumConfig = thisForumConfig
					MyValviNixUpdateUserGrade.ForumConfig = thisForumConfig
					MyValviNixUpdateUserMoney.ForumConfig = thisForumConfig
				End If
			Else
				Dim UserReAction As String = Request.QueryString("ReAction")
				If UserReAction = "UpdatePost" Then
					MyValviNixUpdatePost.Visible = True
					MyValviNixUpdatePost.DBeginID = CInt(Request.QueryString("EndID")) + 1
					MyValviNixUpdatePost.ForumConfig = thisForumConfig
				ElseIf UserReAction = "UpdateUBB" Then
					MyValviNixUpdateUBB.Visible = True
					MyValviNixUpdateUBB.DBeginID = CInt(Request.QueryString("EndID")) + 1
					MyValviNixUpdateUBB.ForumConfig = thisForumConfig
				Else
					' As in the user branch, an unknown or missing ReAction shows the whole group
					' without setting DBeginID.
					MyValviNixUpdate.Visible = True
					MyValviNixUpdatePost.Visible = True
					MyValviNixUpdateUBB.Visible = True
					MyValviNixUpdate.ForumConfig = thisForumConfig
					MyValviNixUpdatePost.ForumConfig = thisForumConfig
					MyValviNixUpdateUBB.ForumConfig = thisForumConfig
				End If
			End If
		End If
		' Clearing the local variable leaves the reference already given to each control in
		' place.
		thisForumConfig = Nothing
	End Sub
End Class
