''' <summary>
''' Builds one ForumConfig labelled "上传文件" on every load and hands that same instance to both the
''' header and the ElsaFen control, so they render from one shared configuration. Clearing the local
''' variable afterwards drops only this handler's reference; the two controls keep theirs.
''' </summary>
Public Class ValviNixPostUpLoad
    Inherits System.Web.UI.Page

    Protected WithEvents MyValviNixHeader As Controls.ValviNixHeader
    Protected WithEvents MyElsaFen As Controls.ElsaFen


#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    '注意: 以下占位符声明是 Web 窗体设计器所必需的。
    '不要删除或移动它。
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Web 窗体设计器要求该方法调用

        '不要使用代码编辑器修改它。
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ValviNixForumConfig As New ValviNixCheck.ForumConfig("上传文件")

        MyValviNixHeader.ForumConfig = ValviNixForumConfig
        MyElsaFen.ForumConfig = ValviNixForumConfig

        ValviNixForumConfig = Nothing
    End Sub

End Class
