''' <summary>
''' Runs one batch of a forum maintenance job chosen by the ActionType query value, and only for an
''' administrator. Page_Load checks the user's master flag and the page permission, writes the page
''' head, then hands the shared ForumConfig to one handler. Each handler shows a progress table from
''' ValviNixFlush and calls the matching data-layer update with BeginID and EndID, or with ForumID.
''' On success it logs the work and ends with Server.Transfer, either back to ValviNix_Update.aspx
''' for the next batch or to ValviNix_Message.aspx with a result. Because Server.Transfer ends the
''' current page, no handler returns to Page_Load.
''' </summary>
Public Class ValviNix_ShowUpdate
	Inherits System.Web.UI.Page

#Region " Web 窗体设计器生成的代码 "

	'该调用是 Web 窗体设计器所必需的。
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	'以下占位符声明是 Web 窗体设计器所必需的。
	Private designerPlaceholderDeclaration As System.Object

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: Web 窗体设计器要求此方法调用。不要使用代码编辑器修改它。
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' Expiring the response at once and sending no-cache asks the browser to refetch each
		' batch step rather than replay a cached result for the same query string.
		Response.Expires = -1
		Response.ExpiresAbsolute = Now()
		Response.CacheControl = "no-cache"

		Dim thisForumConfig As New IxneTro.ValviNixCheck.ForumConfig("未知")
		' Both checks must pass: the user must be a master, and ValviNixChkMaster must accept this
		' page's path, with apostrophes stripped before the lookup. Or is used rather than OrElse,
		' so the path check runs even when the master flag is already False.
		If (thisForumConfig.ValviNixUser.Master = False) Or (thisForumConfig.IIxneTroData.ValviNixChkMaster(Request.CurrentExecutionFilePath.ToString.Replace("'", "").Trim) = False) Then
			Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrType=1")
		Else
			Response.Flush()
			Response.Write("<html>" & vbNewLine & "<head>" & vbNewLine & "<title>")
			Response.Write(thisForumConfig.CIxneTro.Default_Info(0) & "----控制面板</title>" & vbNewLine)
			Response.Write("<LINK href=""Css/IxneTro.css"" type=""text/css"" rel=""stylesheet"">" & vbNewLine)
			Response.Write("</head>" & vbNewLine)
			Response.Write("<body bottomMargin=""0"" leftMargin=""0"" topMargin=""0"" rightMargin=""0"">" & vbNewLine)
			' Sends the head and the body tag to the browser before the handler starts its
			' data-layer call.
			Response.Flush()
			Dim ActionType As String = Request.QueryString("ActionType")
			' An ActionType that is absent or matches no case runs no handler and yields an empty
			' body.
			Select Case ActionType
				Case "UpdateForum"
					UpdateForum(thisForumConfig)
				Case "UpdateUserPost"
					UpdateUserPost(thisForumConfig)
				Case "UpdateUserGrade"
					UpdateUserGrade(thisForumConfig)
				Case "UpdateUserMoney"
					UpdateUserMoney(thisForumConfig)
				Case "UpdatePost"
					UpdatePost(thisForumConfig)
				Case "UpdateUBB"
					UpdateUBB(thisForumConfig)
			End Select

			' This line runs only when no handler ran, since every handler path ends in
			' Server.Transfer.
			Response.Write("</body></html>")
		End If
		thisForumConfig = Nothing
	End Sub
	Private Sub UpdateUBB(ByVal ValviNixForumConfig As IxneTro.ValviNixCheck.ForumConfig)
		' The estimate is EndID minus BeginID, so BeginID=1 and EndID=101 show 100. A non-numeric
		' value makes CInt throw.
		Dim strMsg As String = "下面开始更新帖子UBB，预计本次共有" & CInt(Request.QueryString("EndID")) - CInt(Request.QueryString("BeginID")) & "个帖子需要更新"
		Response.Write(ValviNixFlush(strMsg) & vbNewLine)
		Dim UpdateInt As Integer = ValviNixForumConfig.IIxneTroData.ValviNix_UpdateUBB(CInt(Request.QueryString("BeginID")), CInt(Request.QueryString("EndID")))
		' A positive count means rows were processed, so the batch is logged and the next one is
		' requested by passing EndID back to ValviNix_Update.aspx. Zero or less is treated as the
		' end of the records.
		If UpdateInt > 0 Then
			ValviNixForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "更新帖子ID在<b>" & CInt(Request.QueryString("BeginID")) & "-" & CInt(Request.QueryString("EndID")) & "</b>之间的UBB数据", 1, ValviNixForumConfig.ValviNixUser.UserName, Request.CurrentExecutionFilePath)
			Server.Transfer("ValviNix_Update.aspx?ReAction=UpdateUBB&EndID=" & Request.QueryString("EndID"))
		Else
			HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & "已经到了记录的最尾端，请停止更新。")
		End If
	End Sub
	Private Sub UpdatePost(ByVal ValviNixForumConfig As IxneTro.ValviNixCheck.ForumConfig)
		Dim strMsg As String = "下面开始修复帖子，预计本次共有" & CInt(Request.QueryString("EndID")) - CInt(Request.QueryString("BeginID")) & "个主题需要修复"
		Response.Write(ValviNixFlush(strMsg) & vbNewLine)
		Dim UpdateInt As Integer = ValviNixForumConfig.IIxneTroData.ValviNix_UpdatePost(CInt(Request.QueryString("BeginID")), CInt(Request.QueryString("EndID")))
		' Same continuation rule as UpdateUBB: a positive count logs the range and loops back with
		' EndID, and any other value ends the run.
		If UpdateInt > 0 Then
			ValviNixForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "修复主题ID在<b>" & CInt(Request.QueryString("BeginID")) & "-" & CInt(Request.QueryString("EndID")) & "</b>之间的帖子数据", 1, ValviNixForumConfig.ValviNixUser.UserName, Request.CurrentExecutionFilePath)
			Server.Transfer("ValviNix_Update.aspx?ReAction=UpdatePost&EndID=" & Request.QueryString("EndID"))
		Else
			HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & "已经到了记录的最尾端，请停止更新。")
		End If
	End Sub
	Private Sub UpdateUserMoney(ByVal ValviNixForumConfig As IxneTro.ValviNixCheck.ForumConfig)
		Dim strMsg As String = "下面开始更新论坛用户资料，预计本次共有" & CInt(Request.QueryString("EndID")) - CInt(Request.QueryString("BeginID")) & "个用户需要更新"
		Response.Write(ValviNixFlush(strMsg) & vbNewLine)
		Dim UpdateInt As Integer = ValviNixForumConfig.IIxneTroData.ValviNix_UpdateUserMoney(CInt(Request.QueryString("BeginID")), CInt(Request.QueryString("EndID")))
		' Unlike the UBB and post repairs, the user handlers split the result three ways: a
		' positive count continues, zero means no users remain, and a negative count is reported
		' as an unknown failure.
		If UpdateInt > 0 Then
			ValviNixForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "更新用户ID在<b>" & CInt(Request.QueryString("EndID")) - CInt(Request.QueryString("BeginID")) & "</b>之间的金钱/经验数据", 1, ValviNixForumConfig.ValviNixUser.UserName, Request.CurrentExecutionFilePath)
			' ValviNix_Update.aspx starts the next batch at EndID + 1, so EndID must be passed
			' through unchanged.
			Server.Transfer("ValviNix_Update.aspx?ActionType=UpdateUser&ReAction=UserMoney&EndID=" & Request.QueryString("EndID"))
		ElseIf UpdateInt = 0 Then
			HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & "已经到了记录的最尾端，请停止更新。")
		Else
			'发生未知错误
			HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & "发生未知错误。,更新失败。")
		End If
	End Sub
	Private Sub UpdateUserGrade(ByVal ValviNixForumConfig As IxneTro.ValviNixCheck.ForumConfig)
		Dim strMsg As String = "下面开始更新论坛用户资料，预计本次共有" & CInt(Request.QueryString("EndID")) - CInt(Request.QueryString("BeginID")) & "个用户需要更新"
		Response.Write(ValviNixFlush(strMsg) & vbNewLine)
		Dim UpdateInt As Integer = ValviNixForumConfig.IIxneTroData.ValviNix_UpdateUserGrade(CInt(Request.QueryString("BeginID")), CInt(Request.QueryString("EndID")))
		If UpdateInt > 0 Then
			ValviNixForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "更新用户ID在<b>" & CInt(Request.QueryString("EndID")) - CInt(Request.QueryString("BeginID")) & "</b>之间的等级数据", 1, ValviNixForumConfig.ValviNixUser.UserName, Request.CurrentExecutionFilePath)
			' ReAction tells ValviNix_Update.aspx which user field to resume, here the grade data.
			Server.Transfer("ValviNix_Update.aspx?ActionType=UpdateUser&ReAction=UserGrade&EndID=" & Request.QueryString("EndID"))
		ElseIf UpdateInt = 0 Then
			HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & "已经到了记录的最尾端，请停止更新。")
		Else
			'发生未知错误
			HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & "发生未知错误。,更新失败。")
		End If
	End Sub
	Private Sub UpdateUserPost(ByVal ValviNixForumConfig As IxneTro.ValviNixCheck.ForumConfig)
		Dim strMsg As String = "下面开始更新论坛用户资料，预计本次共有" & CInt(Request.QueryString("EndID")) - CInt(Request.QueryString("BeginID")) & "个用户需要更新"
		Response.Write(ValviNixFlush(strMsg) & vbNewLine)
		Dim UpdateInt As Integer = ValviNixForumConfig.IIxneTroData.ValviNix_UpdateUserPost(CInt(Request.QueryString("BeginID")), CInt(Request.QueryString("EndID")))
		If UpdateInt > 0 Then
			ValviNixForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "更新用户ID在<b>" & CInt(Request.QueryString("EndID")) - CInt(Request.QueryString("BeginID")) & "</b>之间的发帖数据", 1, ValviNixForumConfig.ValviNixUser.UserName, Request.CurrentExecutionFilePath)
			Server.Transfer("ValviNix_Update.aspx?ActionType=UpdateUser&ReAction=UserPost&EndID=" & Request.QueryString("EndID"))
		ElseIf UpdateInt = 0 Then
			HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & "已经到了记录的最尾端，请停止更新。")
		Else
			'发生未知错误
			HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & "发生未知错误。,更新失败。")
		End If
	End Sub
	Private Sub UpdateForum(ByVal ValviNixForumConfig As IxneTro.ValviNixCheck.ForumConfig)
		Dim UpdateInt As Integer
		Dim ForumID As Integer = 0
		' An empty or absent ForumID leaves it at 0, which selects all forums. A value that
		' ValviNixIsInteger rejects goes to an error page, and the method stops here.
		If Request.QueryString("ForumID") <> "" Then
			If ValviNixForumConfig.ValviNixIsInteger(Request.QueryString("ForumID")) = False Then
				Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & "请指定正确的参数。")
			Else
				ForumID = CInt(Request.QueryString("ForumID"))
			End If
		End If
		' The count returned here is both shown in the message and passed into
		' ValviNix_UpdateForum.
		UpdateInt = ValviNixForumConfig.IIxneTroData.ValviNix_UpdateCount(1, ForumID)

		Dim strMsg As String = "下面开始更新论坛版面资料，共有" & UpdateInt & "个版面需要更新"
		Response.Write(ValviNixFlush(strMsg) & vbNewLine)

		Dim strForumMsg As String
		' Only a positive ForumID names a single forum in the log and result text; 0 produces the
		' all-forums wording.
		If ForumID > 0 Then
			strForumMsg = "更新ID号为<b>" & ForumID & "</b>的论坛版面"
		Else
			strForumMsg = "更新所有论坛版面"
		End If
		' ValviNix_UpdateForum gets the forum ID, the count from ValviNix_UpdateCount and the
		' skin's NomalPath, and reports success as a Boolean. Only success is logged.
		If ValviNixForumConfig.IIxneTroData.ValviNix_UpdateForum(ForumID, UpdateInt, ValviNixForumConfig.ValviNixSkin.NomalPath) = True Then
			ValviNixForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, strForumMsg, 1, ValviNixForumConfig.ValviNixUser.UserName, Request.CurrentExecutionFilePath)
			' MessageType=1 with SucMessages selects the success display, whereas the error paths
			' use MessageType=0 with ErrMessages.
			HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=" & strForumMsg & "成功！")
		Else
			'发生未知错误
			HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & "发生未知错误。," & strForumMsg & "失败。")
		End If
	End Sub
	''' <summary>
	''' Only builds and returns markup; it neither writes nor flushes the response. The message sits
	''' above a 400-pixel bar whose image img2 starts at width 0 and whose text txt2 starts at 0
	''' percent, and nothing in this class changes either one.
	''' </summary>
	Private Function ValviNixFlush(ByVal UpdateMsg As String) As String
		Dim strReturn As String
		strReturn = "<TABLE class=""TableBody1"" cellSpacing=""0"" cellPadding=""0"" align=""center"" border=""0"">" & _
			"<tr><td class=""Tablebody2"" width=""*"" colSpan=""2"" rowSpan=""2"">" & _
			"<table cellpadding=""0"" cellspacing=""0"" border=""0"" width=""90%"" align=""center"">" & _
			"<tr><td colspan=""2"" align=""center"">" & UpdateMsg & _
			"<table width=""400"" border=""0"" cellspacing=""1"" cellpadding=""1"">" & _
			"<tr><td bgcolor=""000000"" align=""center"">" & _
			"<table width=""400"" border=""0"" cellspacing=""0"" cellpadding=""1"">" & _
			"<tr><td bgcolor=""ffffff"" height=""9"">" & _
			"<img src=""ValviNixSkin/ValviNix/Images/Bar/bar3.gif"" width=""0"" height=""16"" id=""img2"" name=""img2"" align=""absmiddle"">" & _
			"</td></tr>" & _
			"</table>" & _
			"</td></tr>" & _
			"</table>" & _
			"<span id=""txt2"" name=""txt2"" style=""font-size:9pt"">0</span><span style=""font-size:9pt"">%</span>" & _
			"</td></tr>" & _
			"</table>" & _
			"</td><td width=""3"" height=""3""><IMG src=""Images/ValviNix/dot.gif"" border=""0""></td></tr>" & _
			"<tr><td class=""TableBody3"" width=""3"" height=""*""><IMG src=""Images/ValviNix/dot.gif"" border=""0""></td></tr>" & _
			"<tr><td width=""20""><IMG src=""Images/ValviNix/dot.gif"" border=""0""></td><td class=""TableBody3"" width=""98%"" height=""4""><IMG src=""Images/ValviNix/dot.gif"" border=""0""></td><td class=""TableBody3"" width=""3"" height=""4""><IMG src=""Images/ValviNix/dot.gif"" border=""0""></td></tr>" & _
			"</TABLE>"

		Return strReturn
	End Function

End Class
