Public Class Index
    Inherits System.Web.UI.Page


    Protected WithEvents MyValviNixHeader As IxneTro.Controls.ValviNixHeader

    Protected WithEvents MyValviNixTop As IxneTro.Controls.ValviNixTop
    Protected WithEvents MyValviNixNewInfo As IxneTro.Controls.ValviNixBaseInfo
    Protected WithEvents MyForumGroupsList As IxneTro.Controls.ValviNixForumGroups
    Protected WithEvents MyValviNixLink As IxneTro.Controls.ValviNixLink
    Protected WithEvents MyValviNixMessage As IxneTro.Controls.ValviNixMessage


    Protected WithEvents MyValviNixFooter As IxneTro.Controls.ValviNixFooter

    Protected WithEvents MyValviNixControls As IxneTro.Controls.ValviNixControls

#Region " Web 窗体设计器生成的代码 "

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


        Dim BeginTime As Double
        Dim EndTime As Double
        ' The home page never reports an error itself, so the message control is hidden even
        ' though its templates are set below.
        MyValviNixMessage.Visible = False
        BeginTime = Timer
        Dim ValviNixForumConfig As IxneTro.ValviNixCheck.ForumConfig
        Dim ValviNixForumGroups As IxneTro.Components.ValviNixForumGroups
        ' The label given to the constructor is the same one passed to the header's State, and
        ' this single config instance is shared by most controls on the page.
        ValviNixForumConfig = New ValviNixCheck.ForumConfig("论坛首页")
        MyValviNixHeader.ForumConfig = ValviNixForumConfig
        MyValviNixHeader.State = "论坛首页"
        MyValviNixTop.ForumConfig = ValviNixForumConfig
        MyValviNixNewInfo.ForumConfig = ValviNixForumConfig

        ' The current skin's normal path is the only argument GetAllForum receives, so the loaded
        ' groups depend on the active skin.
        ValviNixForumGroups = ValviNixForumConfig.IIxneTroData.GetAllForum(ValviNixForumConfig.ValviNixSkin.NomalPath)
        ' The template path is the skin's template folder plus a fixed file name, so changing the
        ' skin changes the markup used for the group list.
        MyForumGroupsList.Template = ValviNixForumConfig.ValviNixSkin.Template & "ValviNixForumGroups.ascx"
        MyForumGroupsList.DataSource = ValviNixForumGroups

        MyValviNixLink.DataSource = ValviNixForumConfig.IIxneTroData.ValviNix_Links
        MyValviNixLink.ForumConfig = ValviNixForumConfig

        MyValviNixControls.ForumConfig = ValviNixForumConfig

        MyValviNixMessage.ErrTemplate = ValviNixForumConfig.ValviNixSkin.Template & "ValviNixError.ascx"
        MyValviNixMessage.SucTemplate = ValviNixForumConfig.ValviNixSkin.Template & "ValviNixSuccess.ascx"
        MyValviNixMessage.ErrControls = "ValviNixError"
        MyValviNixMessage.SucControls = "ValviNixSuccess"


        MyValviNixFooter.Visible = True
        MyValviNixFooter.CopyRight = ValviNixForumConfig.CIxneTro.Default_Copyright
        ' The footer's time display is switched on only when setting 16 converts to 1, and CInt
        ' throws if that setting is not numeric.
        If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(16)) = 1 Then MyValviNixFooter.ShowTime = True
        EndTime = Timer
        ' Timer returns seconds since midnight, so the difference times 1000 gives milliseconds
        ' rounded to five decimals; for example, 0.0123 seconds becomes 12.30000.
        MyValviNixFooter.TotalTime = FormatNumber((EndTime - BeginTime) * 1000, 5)
        ' This is read after the forum and link loads, so those calls have already gone through
        ' the data object.
        MyValviNixFooter.SQLQuery = ValviNixForumConfig.IIxneTroData.SQLQuery
    End Sub

End Class
