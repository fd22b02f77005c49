' Builds the short-message page. One ForumConfig is created per request and passed to the header,
' message, message-box and footer controls. Visitors who are not signed in get an error message in
' place of the message-box control. The footer then shows the page-build time and the data layer's
' query count.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports IxneTro.Components
Imports IxneTro.ValviNixCheck
Imports IxneTro.Common
Public Class ValviNixSms
    Inherits System.Web.UI.Page
    Protected WithEvents MyValviNixHeader As Controls.ValviNixHeader
    Protected WithEvents MyValviNixSms As Controls.ValviNixSms
    Protected WithEvents MyValviNixMessage As Controls.ValviNixMessage
    Protected WithEvents MyValviNixFooter As Controls.ValviNixFooter


#Region " Web 窗体设计器生成的代码 "
    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Web 窗体设计器要求该调用。
        InitializeComponent()
    End Sub

#End Region
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim StartTime As Double
        Dim EndTime As Double
        ' Timer gives seconds since midnight, so the difference times 1000 is milliseconds. For
        ' example, 100.25 to 100.3125 gives 62.5, which FormatNumber shows as 62.50000.
        StartTime = Timer
        MyValviNixMessage.Visible = False
        Dim ValviNixForumConfig As ValviNixCheck.ForumConfig = New ValviNixCheck.ForumConfig("论坛短消息")
        MyValviNixHeader.ForumConfig = ValviNixForumConfig
        MyValviNixHeader.State = "论坛短消息"
        ' Both template paths are prefixed with the current skin's template path, so every skin in
        ' use must contain ValviNixError.ascx and ValviNixSuccess.ascx.
        MyValviNixMessage.ErrTemplate = ValviNixForumConfig.ValviNixSkin.Template & "ValviNixError.ascx"
        MyValviNixMessage.SucTemplate = ValviNixForumConfig.ValviNixSkin.Template & "ValviNixSuccess.ascx"
        MyValviNixMessage.ErrControls = "ValviNixError"
        MyValviNixMessage.SucControls = "ValviNixSuccess"
        ' A UserID of 0 means no signed-in member. The message control then gets no ForumConfig,
        ' so it is hidden.
        If ValviNixForumConfig.ValviNixUser.UserID = 0 Then
            Dim Message As New IxneTro.Components.ValviNixMessage
            Dim Messages As New IxneTro.Components.ValviNixMessages
            Message.Message = "你无权查看此页，请登陆或者联系管理员。"
            Messages.Add(Message)
            MyValviNixMessage.Visible = True
            MyValviNixMessage.DataSource = Messages
            MyValviNixSms.Visible = False
        Else
            MyValviNixSms.ForumConfig = ValviNixForumConfig
        End If

        MyValviNixFooter.Visible = True
        MyValviNixFooter.CopyRight = ValviNixForumConfig.CIxneTro.Default_Copyright
        ' Setting 16 must hold an integer string. Only the value 1 turns on the time display; any
        ' other value leaves ShowTime untouched.
        If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(16)) = 1 Then
            MyValviNixFooter.ShowTime = True
        End If
        EndTime = Timer
        MyValviNixFooter.TotalTime = FormatNumber(((EndTime - StartTime) * 1000), 5)
        MyValviNixFooter.SQLQuery = ValviNixForumConfig.IIxneTroData.SQLQuery
        ValviNixForumConfig = Nothing
    End Sub

End Class
