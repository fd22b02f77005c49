' Lists the signed-in member's short messages one page at a time. Page_Load builds a ForumConfig
' and shares it with the navigation, header, top bar, list and footer controls. For a signed-in
' member it reads the Page and Action query values, fetches one page of messages from the data
' layer and gives the total count to the pager. A visitor with UserID 0 gets a denial message, and
' neither the list nor the pager is shown. The header, top bar and footer are set after the
' branch, so both paths get them.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports IxneTro.Components
Imports IxneTro.ValviNixCheck
Imports IxneTro.Common
Public Class ValviNixSmsList
    Inherits System.Web.UI.Page
    Protected WithEvents MyValviNixHeader As Controls.ValviNixHeader
    Protected WithEvents MyValviNixTop As Controls.ValviNixTop
    Protected WithEvents MyValviNixForumNav As Controls.ValviNixForumNav
    Protected WithEvents MyValviNixSmsList As Controls.ValviNixSmsList
    Protected WithEvents MyValviNixSplitPage As Controls.ValviNixSplitPage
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
        StartTime = Timer
        MyValviNixMessage.Visible = False
        Dim ValviNixForumConfig As ValviNixCheck.ForumConfig = New ValviNixCheck.ForumConfig("用户短信服务")
        MyValviNixForumNav.WebSiteName = ValviNixForumConfig.CIxneTro.Default_Info(0)
        MyValviNixForumNav.ForumConfig = ValviNixForumConfig
        MyValviNixForumNav.NavPic = ValviNixForumConfig.ValviNixSkin.NomalPath & "ValviNixNav.Gif"
        MyValviNixForumNav.Stats = "用户短信服务"
        MyValviNixMessage.ErrTemplate = ValviNixForumConfig.ValviNixSkin.Template & "ValviNixError.ascx"
        MyValviNixMessage.SucTemplate = ValviNixForumConfig.ValviNixSkin.Template & "ValviNixSuccess.ascx"
        MyValviNixMessage.ErrControls = "ValviNixError"
        MyValviNixMessage.SucControls = "ValviNixSuccess"
        ' UserID 0 marks a visitor who is not signed in. Both the list and the pager are hidden so
        ' that only the message shows.
        If ValviNixForumConfig.ValviNixUser.UserID = 0 Then
            Dim Message As New IxneTro.Components.ValviNixMessage
            Dim Messages As New IxneTro.Components.ValviNixMessages
            Message.Message = "你无权查看此页，请登陆或者联系管理员。"
            Messages.Add(Message)
            MyValviNixMessage.Visible = True
            MyValviNixMessage.DataSource = Messages
            MyValviNixSmsList.Visible = False
            MyValviNixSplitPage.Visible = False
        Else

            Dim PageID As Integer
            Dim SmsList As IxneTro.Components.ValviNixSmsList
            Dim SmsType As String
            ' A missing or non-integer Page falls back to page 1. For example, ?Page=abc and no
            ' Page at all both give 1, while ?Page=3 gives 3.
            If Request.QueryString("Page") = "" Then
                PageID = 1
            Else
                If ValviNixForumConfig.ValviNixIsInteger(Request.QueryString("Page")) = False Then
                    PageID = 1
                Else
                    PageID = CInt(Request.QueryString("Page"))
                End If
            End If

            MyValviNixSmsList.ForumConfig = ValviNixForumConfig
            ' Action goes unchecked to both the list control and the data call. It is also carried
            ' into the pager's links, so later pages keep the same message type.
            SmsType = Request.QueryString("Action")
            MyValviNixSmsList.Action = SmsType
            ' Setting 32 is read twice, here and for the pager's EveryPage, so the fetched page
            ' and the pager's page maths use the same figure. SmsCount on the result is the total
            ' the pager divides up.
            SmsList = ValviNixForumConfig.IIxneTroData.ValviNixSmsList(ValviNixForumConfig.ValviNixUser.UserName, SmsType, 20, PageID, CInt(ValviNixForumConfig.CIxneTro.Default_Setting(32)))
            MyValviNixSmsList.DataSource = SmsList
            MyValviNixSplitPage.EveryPage = CInt(ValviNixForumConfig.CIxneTro.Default_Setting(32))
            MyValviNixSplitPage.CurrentPage = PageID
            MyValviNixSplitPage.TotalRec = SmsList.SmsCount
            MyValviNixSplitPage.FileUrl = "ValviNixSmsList.aspx?Action=" & SmsType
        End If
        MyValviNixHeader.ForumConfig = ValviNixForumConfig
        MyValviNixHeader.State = "用户短信服务"
        MyValviNixTop.ForumConfig = ValviNixForumConfig
        MyValviNixFooter.Visible = True
        MyValviNixFooter.CopyRight = ValviNixForumConfig.CIxneTro.Default_Copyright
        If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(16)) = 1 Then
            MyValviNixFooter.ShowTime = True
        End If
        EndTime = Timer
        MyValviNixFooter.TotalTime = FormatNumber(((EndTime - StartTime) * 1000), 5)
        MyValviNixFooter.SQLQuery = ValviNixForumConfig.IIxneTroData.SQLQuery
        ValviNixForumConfig = Nothing
    End Sub

End Class
