' Shows the profile editing control to a signed-in user and a sign-in-required message to anyone
' else. Page_Load builds a ForumConfig and hides both the editor and the message. It wires the
' navigation bar, message templates, header, top bar and footer to that config, then makes one of
' the two visible based on the current user's ID. The footer receives the elapsed load time and
' the SQL query text gathered by the config's data object.
Imports IxneTro.Components
Imports IxneTro.InterFace
Imports IxneTro.Controls
Public Class ValviNixUserModify
    Inherits System.Web.UI.Page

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

    Protected WithEvents MyValviNixHeader As IxneTro.Controls.ValviNixHeader
    Protected WithEvents MyValviNixUserModify As IxneTro.Controls.ValviNixUserModify
    Protected WithEvents MyValviNixFooter As IxneTro.Controls.ValviNixFooter
    Protected WithEvents MyValviNixTop As IxneTro.Controls.ValviNixTop
    Protected WithEvents MyValviNixMessage As IxneTro.Controls.ValviNixMessage
    Protected WithEvents MyValviNixForumNav As IxneTro.Controls.ValviNixForumNav

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim config As ValviNixCheck.ForumConfig
        Dim tr As Double
        ' Timer is seconds since midnight; the footer time below is this difference times 1000, in
        ' milliseconds.
        tr = Timer

        Me.MyValviNixMessage.Visible = False
        Me.MyValviNixUserModify.Visible = False


        ' The page title uses UserName from the query string, HTML-encoded as on the profile page.
        config = New ValviNixCheck.ForumConfig("查看" & Server.HtmlEncode(Request.QueryString("UserName")) & "的个人资料")
        Me.MyValviNixForumNav.WebSiteName = config.CIxneTro.Default_Info(0)
        Me.MyValviNixForumNav.ForumConfig = config
        Me.MyValviNixForumNav.NavPic = config.ValviNixSkin.NomalPath & "ValviNixNav.Gif"
        Me.MyValviNixForumNav.Stats = "修改用户资料"

        Me.MyValviNixMessage.ErrTemplate = config.ValviNixSkin.Template & "ValviNixError.ascx"
        Me.MyValviNixMessage.SucTemplate = config.ValviNixSkin.Template & "ValviNixSuccess.ascx"
        Me.MyValviNixMessage.ErrControls = "ValviNixError"
        Me.MyValviNixMessage.SucControls = "ValviNixSuccess"
        ' A user ID of zero or less counts as not signed in: such a request sees only the message,
        ' and the editor control is never given the config.
        If config.ValviNixUser.UserID <= 0 Then
            Me.MyValviNixMessage.Visible = True
            Dim myMessages As ValviNixMessages = New ValviNixMessages
            Dim myMessage As Components.ValviNixMessage = New Components.ValviNixMessage
            myMessage.Message = "此页面要求登陆后才能操作。"
            myMessages.Add(myMessage)
            Me.MyValviNixMessage.DataSource = myMessages
        Else
            Me.MyValviNixUserModify.Visible = True
            Me.MyValviNixUserModify.ForumConfig = config
        End If
        Me.MyValviNixHeader.ForumConfig = config
        Me.MyValviNixHeader.State = "修改个人资料"
        Me.MyValviNixTop.ForumConfig = config
        Me.MyValviNixFooter.Visible = True
        Me.MyValviNixFooter.CopyRight = config.CIxneTro.Default_Copyright
        ' ShowTime is turned on only when setting entry 16 equals 1; the elapsed time is still
        ' computed and assigned.
        If CInt(config.CIxneTro.Default_Setting(16)) = 1 Then
            Me.MyValviNixFooter.ShowTime = True
        End If
        Dim tmpStr As Double
        tmpStr = Timer
        ' Five decimals are kept; each -2 is TriState.UseDefault, so digit grouping and negative
        ' format follow regional settings.
        Me.MyValviNixFooter.TotalTime = FormatNumber((tmpStr - tr) * 1000, 5, -2, -2, -2)
        Me.MyValviNixFooter.SQLQuery = config.IIxneTroData.SQLQuery
    End Sub

End Class
