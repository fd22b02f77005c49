' Builds the shared page frame for the basic-profile edit page. It creates one ForumConfig and
' passes it, together with skin paths, to the navigation, header and footer controls. It sets
' templates on the message control, which it hides. It ends by putting the elapsed time and the
' value of IIxneTroData.SQLQuery in the footer.
Imports System
Imports System.Web


Public Class ValviNixBaseModify
    Inherits System.Web.UI.Page

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents MyValviNixHeader As Controls.ValviNixHeader
    Protected WithEvents MyValviNixForumNav As Controls.ValviNixForumNav
    Protected WithEvents MyValviNixMessage As Controls.ValviNixMessage
    Protected WithEvents MyValviNixFooter As Controls.ValviNixFooter

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        Dim PageStartTime As Double
        Dim PageEndTime As Double

        ' Timer counts seconds since midnight, so the difference taken below times only the setup
        ' done in Page_Load, not the later rendering of the controls.
        PageStartTime = Microsoft.VisualBasic.DateAndTime.Timer '记录页面开始执行时间，用于计算页面执行时间。

        ' The message control stays hidden here; this code only points it at the error and success
        ' templates.
        MyValviNixMessage.Visible = False

        '-------------------------------------------------------------------

        Dim ValviNixForumConfig As New ValviNixCheck.ForumConfig("基本资料修改")

        MyValviNixForumNav.WebSiteName = ValviNixForumConfig.CIxneTro.Default_Info(0)
        MyValviNixForumNav.ForumConfig = ValviNixForumConfig
        MyValviNixForumNav.NavPic = ValviNixForumConfig.ValviNixSkin.NomalPath & "ValviNixNav.Gif"
        MyValviNixForumNav.Stats = "基本资料修改"

        MyValviNixMessage.ErrTemplate = ValviNixForumConfig.ValviNixSkin.Template & "ValviNixError.ascx"
        MyValviNixMessage.SucTemplate = ValviNixForumConfig.ValviNixSkin.Template & "ValviNixSuccess.ascx"


        MyValviNixMessage.ErrControls = "ValviNixError"
        MyValviNixMessage.SucControls = "ValviNixSuccess"

        MyValviNixHeader.ForumConfig = ValviNixForumConfig

        MyValviNixFooter.Visible = True

        MyValviNixFooter.CopyRight = ValviNixForumConfig.CIxneTro.Default_Copyright

        ' Entry 16 of Default_Setting switches the footer time display on when it equals 1; CInt
        ' throws if that entry is not numeric.
        If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(16)) = 1 Then

            MyValviNixFooter.ShowTime = True

        End If

        ' For example, 0.0123 seconds between the two readings becomes 12.3 ms, formatted with
        ' five decimals as 12.30000.
        PageEndTime = Microsoft.VisualBasic.DateAndTime.Timer

        '--输出执行时间
        MyValviNixFooter.TotalTime = FormatNumber(((PageEndTime - PageStartTime) * 1000), 5) '执行的时间

        MyValviNixFooter.SQLQuery = ValviNixForumConfig.IIxneTroData.SQLQuery

    End Sub

End Class
