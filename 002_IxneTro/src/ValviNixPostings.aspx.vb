Imports System.Security.Cryptography
Public Class ValviNixPostings
    Inherits System.Web.UI.Page

    Protected WithEvents MyValviNixForumNav As Controls.ValviNixForumNav
    Protected WithEvents MyValviNixFooter As Controls.ValviNixFooter
    Protected WithEvents MyValviNixPostings As Controls.ValviNixPostings
    Protected WithEvents MyValviNixHeader As Controls.ValviNixHeader
    Protected WithEvents MyValviNixMessage As Controls.ValviNixMessage
    Protected WithEvents MyValviNixTop As Controls.ValviNixTop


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
        '在此处放置用户代码以初始化页面
        Dim TempNow As Date = Now

        ' Both start hidden so that only the branch chosen below turns one on; the error paths
        ' leave the postings list hidden.
        MyValviNixMessage.Visible = False
        MyValviNixPostings.Visible = False
        '初始化控件
        Dim ValviNixForumConfig As New ValviNixCheck.ForumConfig("帖子管理")
        MyValviNixForumNav.ForumConfig = ValviNixForumConfig
        MyValviNixForumNav.WebSiteName = ValviNixForumConfig.CIxneTro.Default_Info(0)      '论坛名称
        MyValviNixForumNav.NavPic = ValviNixForumConfig.ValviNixSkin.NomalPath & "ValviNixNav.Gif"

        ' A non-positive ID means the request named no usable board. A positive ID whose lookup
        ' left ValviNixForum.ForumID at 0 means no such board exists. Either case shows only an
        ' error.
        If ValviNixForumConfig.ForumID <= 0 Then
            ' Errors reach the page as a one-item message list bound to the message control;
            ' PageType 0 marks the page as not belonging to a board.
            Dim MyErrorMessages As New Components.ValviNixMessages
            Dim MyErrorMessage1 As New Components.ValviNixMessage
            MyErrorMessage1.Message = "请指定正确的参数。"
            MyErrorMessages.Add(MyErrorMessage1)
            MyValviNixMessage.Visible = True
            MyValviNixMessage.DataSource = MyErrorMessages

            MyValviNixForumNav.Stats = "错误消息"               '页面标识
            MyValviNixForumNav.PageType = 0               '页面类型：0：其他，1：论坛，2：主题。

            MyErrorMessage1 = Nothing
            MyErrorMessages = Nothing
        Else
            If ValviNixForumConfig.ValviNixForum.ForumID = 0 Then
                Dim MyErrorMessages As New Components.ValviNixMessages
                Dim MyErrorMessage1 As New Components.ValviNixMessage
                MyErrorMessage1.Message = "没有找到这个版面，请指定正确的参数。"
                MyErrorMessages.Add(MyErrorMessage1)
                MyValviNixMessage.Visible = True
                MyValviNixMessage.DataSource = MyErrorMessages

                MyValviNixForumNav.Stats = "错误消息"               '页面标识
                MyValviNixForumNav.PageType = 0               '页面类型：0：其他，1：论坛，2：主题。

                MyErrorMessage1 = Nothing
                MyErrorMessages = Nothing
            Else
                ' Only this path makes the postings control visible and gives the nav a board ID;
                ' PageType 1 tells the nav this is a board page.
                MyValviNixForumNav.Stats = "帖子管理"               '页面标识
                MyValviNixPostings.Visible = True
                MyValviNixPostings.ForumConfig = ValviNixForumConfig

                MyValviNixForumNav.ForumID = ValviNixForumConfig.ForumID                          '论坛ID
                MyValviNixForumNav.PageType = 1               '页面类型：0：其他，1：论坛，2：主题。
            End If
        End If

        MyValviNixHeader.ForumConfig = ValviNixForumConfig
        MyValviNixHeader.State = "帖子管理"
        MyValviNixTop.ForumConfig = ValviNixForumConfig

        ' Template paths are the skin's Template prefix plus a file name, so a prefix of
        ' "Skins/Default/" yields "Skins/Default/ValviNixError.ascx".
        MyValviNixMessage.ErrTemplate = ValviNixForumConfig.ValviNixSkin.Template & "ValviNixError.ascx"
        MyValviNixMessage.SucTemplate = ValviNixForumConfig.ValviNixSkin.Template & "ValviNixSuccess.ascx"
        MyValviNixMessage.ErrControls = "ValviNixError"
        MyValviNixMessage.SucControls = "ValviNixSuccess"
        MyValviNixFooter.Visible = True
        MyValviNixFooter.CopyRight = ValviNixForumConfig.CIxneTro.Default_Copyright
        ' Setting 16 must convert to the integer 1 to show timing; any other number leaves
        ' ShowTime unset, and a value CType cannot convert throws.
        If CType(ValviNixForumConfig.CIxneTro.Default_Setting(16), Integer) = 1 Then
            MyValviNixFooter.ShowTime = True
        End If
        ' TotalTime is the milliseconds since TempNow was taken at the top of this handler.
        MyValviNixFooter.TotalTime = (Now.Subtract(TempNow)).TotalMilliseconds
        MyValviNixFooter.SQLQuery = ValviNixForumConfig.IIxneTroData.SQLQuery
        ValviNixForumConfig = Nothing
    End Sub

End Class
