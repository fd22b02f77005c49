''' <summary>
''' Admin main frame page: it first checks that the forum user is a master and that
''' Session("AdminFlag") is set, then shows either a server and forum information panel or a help
''' panel, chosen by the Action query value.
''' </summary>
Public Class ValviNix_Main
    Inherits System.Web.UI.Page

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents LitForum_Name As System.Web.UI.WebControls.Literal

    'NOTE: 以下占位符声明是 Web 窗体设计器所必需的。
    '不要删除或移动它。
    Private designerPlaceholderDeclaration As System.Object
    Protected WithEvents TableForumInfo As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents TableHelpInfo As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents MyValviNixBaseInfo As IxneTro.Controls.ValviNixBaseInfo
    Protected WithEvents MyValviNixCopyRight As IxneTro.Controls.ValviNixCopyRight
    Protected WithEvents LitOS As System.Web.UI.WebControls.Literal
    Protected WithEvents LitNetVer As System.Web.UI.WebControls.Literal
    Protected WithEvents LitPhysicalPath As System.Web.UI.WebControls.Literal
    Protected WithEvents LitEmailControls As System.Web.UI.WebControls.Literal
    Protected WithEvents LitUpLoadControls As System.Web.UI.WebControls.Literal
    Protected WithEvents MyValviNixDesignGroup As IxneTro.Controls.ValviNixDesignGroup

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: 该方法调用是 Web 窗体设计器所必需的
        '不要使用代码编辑器修改它。
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Response.Expires = -1
        Response.ExpiresAbsolute = Now()
        Response.CacheControl = "no-cache"

        ' Both panels start hidden and exactly one is shown for an admin, so a redirected request
        ' renders neither.
        TableForumInfo.Visible = False
        TableHelpInfo.Visible = False

        Dim MyValviNixForumConfig As New IxneTro.ValviNixCheck.ForumConfig("未知")

        LitForum_Name.Text = MyValviNixForumConfig.CIxneTro.Default_Info(0)

        ' CStr of a missing Session entry gives "", so a non-master user or a missing AdminFlag
        ' sends the visitor back to the login page.
        If Not MyValviNixForumConfig.ValviNixUser.Master Or CStr(Session("AdminFlag")) = "" Then
            Response.Redirect("ValviNix_Login.aspx")
        Else
            ' Only Action=Main shows the information panel; any other or missing value shows help.
            If Request.QueryString("Action") = "Main" Then
                TableForumInfo.Visible = True
                MyValviNixBaseInfo.ForumConfig = MyValviNixForumConfig
                MyValviNixCopyRight.Visible = True
                LitOS.Text = Request.ServerVariables("OS") & "（ＩＰ：" & Request.ServerVariables("LOCAL_ADDR") & "）"

                LitPhysicalPath.Text = Request.PhysicalApplicationPath.ToString
                ' Only the value 1 in Default_Setting(18) gives the mail-enabled text. Any other
                ' number links to the settings page, and a non-numeric value makes CInt throw.
                If CInt(MyValviNixForumConfig.CIxneTro.Default_Setting(18)) = 1 Then
                    LitEmailControls.Text = "当前邮件组件为<B>ValviNixMail V1.0.0</B>，<font color=red>可以正常发送邮件</font>"
                Else
                    LitEmailControls.Text = "当前系统没有开启发邮件组件，请到<a href=ValviNix_Setting.aspx>论坛基本设置</a>中开启"
                End If
                ' This upload text is fixed and is not checked against the server.
                LitUpLoadControls.Text = "当前上传组件为<B>ElsaFen V2.0.0</B>，<font color=red>可以正常上传文件</font>"
                MyValviNixDesignGroup.Visible = True
            Else
                TableHelpInfo.Visible = True
            End If
        End If
    End Sub

End Class
