Imports IxneTro.Components
Imports IxneTro.InterFace
Imports IxneTro.Controls
Imports System.Web
Public Class ValviNixUserReg
    Inherits System.Web.UI.Page
    Protected WithEvents MyValviNixForumNav As IxneTro.Controls.ValviNixForumNav
    Protected WithEvents MyValviNixFooter As IxneTro.Controls.ValviNixFooter
    Protected WithEvents MyValviNixNewUser As IxneTro.Controls.ValviNixNewUser
    Protected WithEvents MyValviNixHeader As IxneTro.Controls.ValviNixHeader
    Protected WithEvents MyValviNixMessage As IxneTro.Controls.ValviNixMessage
    Protected WithEvents MyValviNixTop As IxneTro.Controls.ValviNixTop

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    '注意: 以下占位符声明是 Web 窗体设计器所必需的。
    '不要删除或移动它。
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Web 窗体设计器要求该调用。
        InitializeComponent()
    End Sub

#End Region
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Now.Subtract(tr) at the end gives a TimeSpan whose TotalMilliseconds becomes the footer
        ' time, covering all the setup in between.
        Dim tr As DateTime = Now
        Me.MyValviNixMessage.Visible = False
        Dim config As ValviNixCheck.ForumConfig = New ValviNixCheck.ForumConfig("新用户注册")
        Me.MyValviNixHeader.ForumConfig = config
        Me.MyValviNixHeader.State = "新用户注册"
        Me.MyValviNixTop.ForumConfig = config

        Me.MyValviNixNewUser.Template = config.ValviNixSkin.Template & "ValviNixUserReg.ascx"
        Me.MyValviNixForumNav.ForumConfig = config
        Me.MyValviNixForumNav.NavPic = config.ValviNixSkin.NomalPath & "ValviNixNav.Gif"
        Me.MyValviNixForumNav.WebSiteName = config.CIxneTro.Default_Info(0)
        Me.MyValviNixForumNav.GetTitle = "新用户注册"
        Me.MyValviNixForumNav.GetUrl = "ValviNixUserReg.aspx"
        Me.MyValviNixForumNav.PageType = 2
        ' IsPostBack is False on the first request, giving the agreement label; any form post back
        ' to this page switches the label to the details step.
        If Me.IsPostBack = False Then
            Me.MyValviNixForumNav.Stats = "注册协议"
        Else
            Me.MyValviNixForumNav.Stats = "注册资料"
        End If

        Me.MyValviNixNewUser.Template = config.ValviNixSkin.Template & "ValviNixUserReg.ascx"
        ' The registration control gets the same config object as the header, top bar and
        ' navigation, so all read one set of settings.
        Me.MyValviNixNewUser.ForumConfig = config
        Me.MyValviNixMessage.ErrTemplate = config.ValviNixSkin.Template & "ValviNixError.ascx"
        Me.MyValviNixMessage.SucTemplate = config.ValviNixSkin.Template & "ValviNixSuccess.ascx"
        Me.MyValviNixMessage.ErrControls = "ValviNixError"
        Me.MyValviNixMessage.SucControls = "ValviNixSuccess"
        Me.MyValviNixFooter.Visible = True
        Me.MyValviNixFooter.CopyRight = config.CIxneTro.Default_Copyright
        ' The footer shows its timing only when setting entry 16 equals 1; TotalTime is assigned
        ' in every case.
        If CInt(config.CIxneTro.Default_Setting(16)) = 1 Then Me.MyValviNixFooter.ShowTime = True
        Me.MyValviNixFooter.TotalTime = Now.Subtract(tr).TotalMilliseconds
        Me.MyValviNixFooter.SQLQuery = config.IIxneTroData.SQLQuery
    End Sub

End Class
