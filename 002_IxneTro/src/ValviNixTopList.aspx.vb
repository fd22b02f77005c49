' Lists forum users in one of several orders picked by the Orders query value, split into pages,
' or shows a permission message instead. Page_Load builds one ForumConfig and passes it to every
' child control. It hides the list, pager and message first, then shows either the list with pager
' or the message, depending on the user group setting. The returned UserCount drives the pager,
' and the footer reports load time and the config's SQL query text.
Imports IxneTro.Components
Imports IxneTro.InterFace
Imports IxneTro.Controls
Public Class ValviNixTopList
    Inherits System.Web.UI.Page
    Protected WithEvents MyValviNixHeader As IxneTro.Controls.ValviNixHeader
    Protected WithEvents MyValviNixTop As IxneTro.Controls.ValviNixTop
    Protected WithEvents MyValviNixForumNav As IxneTro.Controls.ValviNixForumNav
    Protected WithEvents MyValviNixTopList As IxneTro.Controls.ValviNixTopList
    Protected WithEvents MyValviNixSplitPage As IxneTro.Controls.ValviNixSplitPage
    Protected WithEvents MyValviNixMessage As IxneTro.Controls.ValviNixMessage
    Protected WithEvents MyValviNixFooter As IxneTro.Controls.ValviNixFooter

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
        Dim config As ValviNixCheck.ForumConfig
        Dim tr As Double

        ' Timer gives seconds since midnight as a Double; the difference taken at the end, times
        ' 1000, is the footer's load time in milliseconds.
        tr = Timer
        ' Hiding all three first lets the branch below make only the list with pager, or only the
        ' message, visible.
        Me.MyValviNixMessage.Visible = False
        Me.MyValviNixTopList.Visible = False
        Me.MyValviNixSplitPage.Visible = False
        Dim Title As String
        ' Val returns 0 for a missing or non-numeric value, so an absent Orders or Orders=abc
        ' falls to Case Else and gets the same title as 1.
        Select Case Val(Request.QueryString("Orders"))
            Case 1
                Title = "发贴总数Top20"
            Case 2
                Title = "最新用户注册"
            Case 3
                Title = "论坛20大富翁"
            Case 4
                Title = "所有用户列表"
            Case 5
                Title = "管理团队列表"
            Case Else
                Title = "发贴总数Top20"
        End Select
        config = New ValviNixCheck.ForumConfig(Title)
        Me.MyValviNixForumNav.WebSiteName = config.CIxneTro.Default_Info(0)
        Me.MyValviNixForumNav.ForumConfig = config
        Me.MyValviNixForumNav.NavPic = config.ValviNixSkin.NomalPath & "ValviNixNav.Gif"
        Dim t1() As String
        ' Only the second comma-separated field of the group setting is read; the value 1 opens
        ' the list, and any other number leads to the message branch.
        t1 = Split(config.ValviNixUser.UserGroupSetting, ",")
        If CInt(t1(1)) = 1 Then
            Me.MyValviNixTopList.Visible = True
            Me.MyValviNixSplitPage.Visible = True
            Me.MyValviNixForumNav.Stats = Title
            Dim nPage As Integer
            ' A posted Page field wins over the query string; a missing or non-integer value in
            ' whichever source is used falls back to page 1.
            If Request.Form("Page") = "" Then
                If Request.QueryString("Page") = "" Then
                    nPage = 1
                Else
                    If config.ValviNixIsInteger(Request.QueryString("Page")) = False Then
                        nPage = 1
                    Else
                        nPage = Request.QueryString("Page")
                    End If
                End If
            Else
                If config.ValviNixIsInteger(Request.Form("Page")) = False Then
                    nPage = 1
                Else
                    nPage = Request.Form("Page")
                End If
            End If
            Dim nOrders As Integer
            ' nOrders is parsed apart from the title switch and defaults to 1 when Orders is
            ' missing or fails the integer check.
            If Request.QueryString("Orders") = "" Then
                nOrders = 1
            Else
                If config.ValviNixIsInteger(Request.QueryString("Orders")) = False Then
                    nOrders = 1
                Else
                    nOrders = Request.QueryString("Orders")
                End If
            End If
            Dim myUsers As ValviNixUsers
            ' The third argument is setting entry 32; the result holds this page's users plus the
            ' total count that the pager needs.
            myUsers = config.IIxneTroData.ValviNixUserTopList(nOrders, nPage, config.CIxneTro.Default_Setting(32))
            Me.MyValviNixTopList.ForumConfig = config
            Me.MyValviNixTopList.DataSource = myUsers
            Me.MyValviNixTopList.Orders = nOrders


            Me.MyValviNixSplitPage.TotalRec = myUsers.UserCount
            Me.MyValviNixSplitPage.CurrentPage = nPage
            ' The base URL keeps the current Orders value, so page links stay in the same listing.
            Me.MyValviNixSplitPage.FileUrl = "ValviNixTopList.aspx?Orders=" & nOrders
            myUsers = Nothing
        Else
            Me.MyValviNixForumNav.Stats = "错误消息"
            Me.MyValviNixMessage.Visible = True
            Dim myMessages As ValviNixMessages = New ValviNixMessages
            Dim myMessage As Components.ValviNixMessage = New Components.ValviNixMessage
            myMessage.Message = "你没有权限查看该页，请登陆或者和管理员联系。"
            myMessages.Add(myMessage)
            Me.MyValviNixMessage.DataSource = myMessages
        End If
        Me.MyValviNixMessage.ErrTemplate = config.ValviNixSkin.Template & "ValviNixError.ascx"
        Me.MyValviNixMessage.SucTemplate = config.ValviNixSkin.Template & "ValviNixSuccess.ascx"
        Me.MyValviNixMessage.ErrControls = "ValviNixError"
        Me.MyValviNixMessage.SucControls = "ValviNixSuccess"

        Me.MyValviNixHeader.ForumConfig = config
        Me.MyValviNixHeader.State = Title
        Me.MyValviNixTop.ForumConfig = config
        Me.MyValviNixFooter.Visible = True
        Me.MyValviNixFooter.CopyRight = config.CIxneTro.Default_Copyright
        ' ShowTime is set only when setting entry 16 equals 1, while the elapsed time below is
        ' computed either way.
        If CInt(config.CIxneTro.Default_Setting(16)) = 1 Then
            Me.MyValviNixFooter.ShowTime = True
        End If
        Dim tmpStr As Double

        tmpStr = Timer
        ' FormatNumber keeps five decimals; each -2 is TriState.UseDefault, leaving leading digit,
        ' parentheses and grouping to regional settings.
        Me.MyValviNixFooter.TotalTime = FormatNumber((tmpStr - tr) * 1000, 5, -2, -2, -2)
        Me.MyValviNixFooter.SQLQuery = config.IIxneTroData.SQLQuery
        config = Nothing
    End Sub

End Class
