''' <summary>
''' Runs only the shared admin gate: it disables caching, builds the forum config and transfers to
''' the error page any user who is not a master or fails ValviNixChkMaster for this path. A user who
''' passes gets the page's markup with no code-behind work.
''' </summary>
Public Class ValviNix_Data
	Inherits System.Web.UI.Page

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
        Dim ValviNixForumConfig As New ValviNixCheck.ForumConfig("未知")
        If Not (ValviNixForumConfig.ValviNixUser.Master And ValviNixForumConfig.IIxneTroData.ValviNixChkMaster(Request.CurrentExecutionFilePath.ToString.Replace("'", "").Trim)) Then
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrType=1")
            Exit Sub
        End If
    End Sub

End Class
