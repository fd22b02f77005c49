Public Class ValviNixEvent
    Inherits System.Web.UI.Page

    Protected WithEvents MyValviNixHeader As IxneTro.Controls.ValviNixHeader
    Protected WithEvents MyValviNixTop As IxneTro.Controls.ValviNixTop
    Protected WithEvents MyValviNixMessage As IxneTro.Controls.ValviNixMessage
    Protected WithEvents MyValviNixFooter As IxneTro.Controls.ValviNixFooter

#Region " Web 窗体设计器生成的代码 "

    Protected WithEvents MyValviNixForumNav As IxneTro.Controls.ValviNixForumNav

    '以下占位符声明是 Web 窗体设计器所必需的。
    Private designerPlaceholderDeclaration As System.Object

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Web 窗体设计器要求该方法调用 
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ValviNixForumConfig As IxneTro.ValviNixCheck.ForumConfig
        Dim EndTime As Double
        Dim BeginTime As Double

        BeginTime = Timer
        ' This page has no path that shows a message, so the control stays hidden on every
        ' request.
        MyValviNixMessage.Visible = False
        ValviNixForumConfig = New IxneTro.ValviNixCheck.ForumConfig("查看论坛事件")

        MyValviNixForumNav.WebSiteName = ValviNixForumConfig.CIxneTro.Default_Info(0)
        MyValviNixForumNav.ForumConfig = ValviNixForumConfig
        MyValviNixForumNav.NavPic = ValviNixForumConfig.ValviNixSkin.NomalPath & "ValviNixNav.Gif"
        ' The same label is passed to the config constructor, the navigation and the header.
        MyValviNixForumNav.Stats = "查看论坛事件"


        MyValviNixMessage.ErrTemplate = ValviNixForumConfig.ValviNixSkin.Template & "ValviNixError.ascx"
        MyValviNixMessage.SucTemplate = ValviNixForumConfig.ValviNixSkin.Template & "ValviNixSuccess.ascx"
        MyValviNixMessage.ErrControls = "ValviNixError"
        MyValviNixMessage.SucControls = "ValviNixSuccess"

        MyValviNixHeader.ForumConfig = ValviNixForumConfig
        MyValviNixHeader.State = "查看论坛事件"
        MyValviNixTop.ForumConfig = ValviNixForumConfig


        MyValviNixFooter.Visible = True
        MyValviNixFooter.CopyRight = ValviNixForumConfig.CIxneTro.Default_Copyright
        If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(16)) = 1 Then MyValviNixFooter.ShowTime = True
        EndTime = Timer
        ' Milliseconds are computed from Timer as on the home page, rounded to five decimals.
        MyValviNixFooter.TotalTime = FormatNumber((EndTime - BeginTime) * 1000, 5)
        MyValviNixFooter.SQLQuery = ValviNixForumConfig.IIxneTroData.SQLQuery
    End Sub

End Class
