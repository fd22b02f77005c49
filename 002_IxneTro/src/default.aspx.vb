''' <summary>
''' Serves a page whose load handler only marks the response as immediately expired and not
''' cacheable. The page writes no output of its own and reads no request data.
''' </summary>
Public Class ValviNix_Skin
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
		Response.Expires = -1
		Response.ExpiresAbsolute = Now()
		Response.CacheControl = "no-cache"
	End Sub

End Class
