Imports System.Web
''' <summary>
''' Stores the chosen SkinID in the ValviNixSkin cookie for seven days, then returns to the
''' start page.
''' </summary>
Public Class ValviNixSkinSelect
	Inherits System.Web.UI.Page

#Region " Web 窗体设计器生成的代码 "

	'该调用是 Web 窗体设计器所必需的。
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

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
		' A missing or non-numeric SkinID converts to 0 and is stored as 0.
		Dim ValviNixSkinID As Integer = CInt(Val(Request.QueryString("SkinID")))
		Dim Cookie As New HttpCookie("ValviNixSkin")
		Cookie.Value = CStr(ValviNixSkinID)
		Cookie.Expires = Date.Now.AddDays(7)
		Response.Cookies.Add(Cookie)
		Response.Redirect("IxneTro.aspx")
	End Sub
End Class
