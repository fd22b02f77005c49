Imports IxneTro.Components
''' <summary>
''' Attachment page, linked from a post as ValviNixViewFile.aspx?FileID=N: sends the saved file of
''' that upload row under its name, or shows a message when the FileID names no row.
''' </summary>
Public Class ValviNixViewFile
	Inherits System.Web.UI.Page

#Region " Web 窗体设计器生成的代码 "

	'该调用是 Web 窗体设计器所必需的。
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub
	Protected WithEvents MyValviNixHeader As IxneTro.Controls.ValviNixHeader
	Protected WithEvents MyValviNixTop As IxneTro.Controls.ValviNixTop
	Protected WithEvents MyValviNixForumNav As IxneTro.Controls.ValviNixForumNav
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

	''' <summary>
	''' Streams the upload named by the FileID query value as a download. When the value is not an
	''' integer, or no upload is found, the page renders its controls with a message asking for
	''' correct parameters. BeginTime is taken first so the footer can show the elapsed time.
	''' </summary>
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim BeginTime As Double = Timer
		Dim ValviNixForumConfig As New IxneTro.ValviNixCheck.ForumConfig("查看附件")
		Dim ValviNixUpFile As ValviNixUpFile = Nothing
		Dim FileID As Integer
		' A value such as abc fails TryParse, so the lookup is skipped and ValviNixUpFile stays
		' Nothing.
		If Integer.TryParse(Request.QueryString("FileID"), FileID) Then
			ValviNixUpFile = ValviNixForumConfig.IIxneTroData.ValviNixGetUpFile(FileID)
		End If

		If Not ValviNixUpFile Is Nothing Then
			Response.Clear()
			Response.ContentType = "application/octet-stream"
			' GetFileName keeps only the last part of the stored path, so files/a.zip is offered
			' as a.zip.
			Response.AddHeader("Content-Disposition", "attachment; filename=" & System.IO.Path.GetFileName(ValviNixUpFile.FileName))
			Response.WriteFile(Server.MapPath(ValviNixUpFile.FileName))
			' Response.End stops the page after the file is written, so everything below runs only
			' when no file was sent.
			Response.End()
		End If

		Me.MyValviNixForumNav.WebSiteName = ValviNixForumConfig.CIxneTro.Default_Info(0)
		Me.MyValviNixForumNav.ForumConfig = ValviNixForumConfig
		Me.MyValviNixForumNav.NavPic = ValviNixForumConfig.ValviNixSkin.NomalPath & "ValviNixNav.Gif"
		Me.MyValviNixForumNav.Stats = "查看附件"
		Me.MyValviNixMessage.ErrTemplate = ValviNixForumConfig.ValviNixSkin.Template & "ValviNixError.ascx"
		Me.MyValviNixMessage.SucTemplate = ValviNixForumConfig.ValviNixSkin.Template & "ValviNixSuccess.ascx"
		Me.MyValviNixMessage.ErrControls = "ValviNixError"
		Me.MyValviNixMessage.SucControls = "ValviNixSuccess"
		Dim ValviNixMessages As New ValviNixMessages
		Dim ValviNixMessage As New ValviNixMessage
		ValviNixMessage.Message = "请指定正确的参数。"
		ValviNixMessages.Add(ValviNixMessage)
		Me.MyValviNixMessage.DataSource = ValviNixMessages

		Me.MyValviNixHeader.ForumConfig = ValviNixForumConfig
		Me.MyValviNixHeader.State = "查看附件"
		Me.MyValviNixTop.ForumConfig = ValviNixForumConfig
		Me.MyValviNixFooter.CopyRight = ValviNixForumConfig.CIxneTro.Default_Copyright
		' The footer shows the time only when Default_Setting item 16 is 1.
		If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(16)) = 1 Then
			Me.MyValviNixFooter.ShowTime = True
		End If
		' Timer counts seconds, so the difference times 1000 gives milliseconds. For example,
		' 0.0123 seconds becomes 12.3.
		Me.MyValviNixFooter.TotalTime = CSng(FormatNumber((Timer - BeginTime) * 1000, 5, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
		Me.MyValviNixFooter.SQLQuery = ValviNixForumConfig.IIxneTroData.SQLQuery
		ValviNixForumConfig = Nothing
	End Sub

End Class
