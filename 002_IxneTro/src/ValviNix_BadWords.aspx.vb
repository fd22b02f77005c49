''' <summary>
''' Lets a forum master view and save the two filter lists the forum config exposes as
''' Default_BadWords and Default_RegWords. Every request is marked uncacheable and must pass the
''' master check first. A first GET fills the two text boxes from the config and shows the table. A
''' postback instead hands the posted text to ValviNix_BardWords and transfers to
''' ValviNix_Message.aspx with a success or error message.
''' </summary>
Public Class ValviNix_BadWords
	Inherits System.Web.UI.Page

    Protected WithEvents TableBadWords As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents TxtRegSplit As System.Web.UI.WebControls.TextBox
    Protected WithEvents TxtBadWords As System.Web.UI.WebControls.TextBox
    Protected WithEvents LitForum_Name As System.Web.UI.WebControls.Literal

#Region " Web 窗体设计器生成的代码 "

	'该调用是 Web 窗体设计器所必需的。
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	Private designerPlaceholderDeclaration As System.Object

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: Web 窗体设计器要求该方法调用
		InitializeComponent()
	End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Response.Expires = -1
        Response.ExpiresAbsolute = Now()
        Response.CacheControl = "no-cache"
        ' Hidden before the check runs, so a refused request never shows the editor, and a
        ' postback leaves it hidden.
        TableBadWords.Visible = False
        Dim ValviNixForumConfig As New ValviNixCheck.ForumConfig("未知")
        ' Both conditions are needed: the user must be a master and must pass ValviNixChkMaster
        ' for this page's path, with single quotes removed. Server.Transfer ends the request, so
        ' nothing below runs for anyone else.
        If Not (ValviNixForumConfig.ValviNixUser.Master And ValviNixForumConfig.IIxneTroData.ValviNixChkMaster(Request.CurrentExecutionFilePath.ToString.Replace("'", "").Trim)) Then
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrType=1")
            Exit Sub
        End If
        If Not IsPostBack Then
            TableBadWords.Visible = True
            TxtBadWords.Text = ValviNixForumConfig.CIxneTro.Default_BadWords
            TxtRegSplit.Text = ValviNixForumConfig.CIxneTro.Default_RegWords
        Else
            Call SaveBadWords(ValviNixForumConfig)
        End If
        ValviNixForumConfig = Nothing
    End Sub
    Private Sub SaveBadWords(ByVal ValviNixForumConfig As ValviNixCheck.ForumConfig)
        ' Both values are read by field name straight from the posted form, not from the TextBox
        ' controls, so the text box IDs must stay TxtBadWords and TxtRegSplit; a missing field
        ' yields Nothing.
        Dim BadWords As String = Request.Form("TxtBadWords")
        Dim RegWords As String = Request.Form("TxtRegSplit")
        If ValviNixForumConfig.IIxneTroData.ValviNix_BardWords(BadWords, RegWords) Then
            ' A log entry is written only after a successful save, and before the transfer so that
            ' it is not skipped.
            ValviNixForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "更新论坛过滤字符设置", 1, ValviNixForumConfig.ValviNixUser.UserName, Request.CurrentExecutionFilePath)
            Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=论坛过滤字符设置成功！")
        Else
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=论坛过滤字符设置失败！")
        End If
    End Sub
End Class
