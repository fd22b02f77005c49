' Runs the admin page for forum user points settings. Page_Load turns off caching and applies the
' same master check as the other admin pages. On first load it shows the form through
' ShowUserSetting, and on postback it saves through SaveUserSetting. ShowUserSetting fills the
' forum list and twelve text boxes from either a forum's settings or the defaults. SaveUserSetting
' reads the same twelve boxes back, in index order, and passes them with the selected forums and
' the default flag to ValviNix_UserWealth, then transfers to the message page.
Imports System
Imports System.Web

Public Class ValviNix_Wealth
    Inherits System.Web.UI.Page

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents IsDefault As System.Web.UI.WebControls.CheckBox
    Protected WithEvents ForumSelected As System.Web.UI.WebControls.ListBox
    Protected WithEvents TableAds As System.Web.UI.HtmlControls.HtmlTable
    ''' <summary>
    ''' Each Default_UserSettingN box holds entry N of the twelve comma-separated settings; the
    ''' declaration order here does not matter.
    ''' </summary>
    Protected WithEvents Default_UserSetting0 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_UserSetting3 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_UserSetting6 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_UserSetting7 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_UserSetting8 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_UserSetting9 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_UserSetting10 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_UserSetting11 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_UserSetting1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_UserSetting2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_UserSetting4 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_UserSetting5 As System.Web.UI.WebControls.TextBox
    Protected WithEvents LitForum_Name As System.Web.UI.WebControls.Literal

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        System.Web.HttpContext.Current.Response.Expires = -1
        System.Web.HttpContext.Current.Response.ExpiresAbsolute = Now() '   设置页面失效性立即产生
        System.Web.HttpContext.Current.Response.CacheControl = "no-cache" ' HTTP1.1客户端不缓存

        '-----------
        TableAds.Visible = False

        Dim ValviNixForumConfig As New ValviNixCheck.ForumConfig("未知")

        LitForum_Name.Text = ValviNixForumConfig.CIxneTro.Default_Info(0)

        '--判断用户是否管理员
        If ValviNixForumConfig.ValviNixUser.Master = False Or ValviNixForumConfig.IIxneTroData.ValviNixChkMaster(Request.CurrentExecutionFilePath.ToString.Replace("'", "").Trim) = False Then

            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrType=1")

        Else

            '----
            If IsPostBack = False Then

                TableAds.Visible = True

                Call ShowUserSetting(ValviNixForumConfig)

            Else

                Call SaveUserSetting(ValviNixForumConfig)

            End If

        End If

        '---
        ValviNixForumConfig = Nothing

    End Sub
    Private Sub ShowUserSetting(ByVal ValviNixForumConfig As ValviNixCheck.ForumConfig)

        Dim UserSettings As String()

        Dim ValviNixJumpForum As Components.ValviNixJumpForum = Nothing
        Dim ValviNixJumpForums As Components.ValviNixJumpForums

        Dim i, k As Integer

        Dim TmpListItem As System.Web.UI.WebControls.ListItem = Nothing

        ValviNixJumpForums = ValviNixForumConfig.IIxneTroData.ValviNixJumpForum

        ' Val returns 0 for non-numeric text, so a missing, zero, negative or non-numeric ForumID
        ' all pre-check IsDefault.
        If System.Web.HttpContext.Current.Request.QueryString("ForumID") = "" OrElse Val(System.Web.HttpContext.Current.Request.QueryString("ForumID")) <= 0 Then

            IsDefault.Checked = True

        End If

        For i = 0 To ValviNixJumpForums.Count - 1

            TmpListItem = New System.Web.UI.WebControls.ListItem

            ValviNixJumpForum = ValviNixJumpForums(i)

            ' The forum whose ID equals the ForumID query value is preselected in the list.
            If ValviNixJumpForum.ForumID = System.Web.HttpContext.Current.Request.QueryString("ForumID") Then

                TmpListItem.Selected = True

            End If

            TmpListItem.Value = ValviNixJumpForum.ForumID

            ' Top-level forums get a "╋" prefix; deeper ones get one full-width space per level
            ' and then "├", e.g. depth 2 gives two spaces plus "├Name".
            If ValviNixJumpForum.ForumDepth = 0 Then

                TmpListItem.Text = "╋" & ValviNixJumpForum.ForumName

            Else

                TmpListItem.Text = ""

                For k = 1 To ValviNixJumpForum.ForumDepth

                    TmpListItem.Text += "　"

                Next

                TmpListItem.Text += "├" & ValviNixJumpForum.ForumName

            End If

            ForumSelected.Items.Add(TmpListItem)

        Next

        ' When ForumConfig.ForumID is above 0, the forum's own setting string is split on commas;
        ' otherwise the default array is used. Either must have at least 12 entries, or the
        ' indexing below throws.
        If ValviNixForumConfig.ForumID > 0 Then

            UserSettings = Split(ValviNixForumConfig.ValviNixForum.Forum_UserSetting, ",")

        Else

            UserSettings = ValviNixForumConfig.CIxneTro.Default_UserSetting

        End If

        ' Entry i fills box i, the same order SaveUserSetting joins them back.
        Default_UserSetting0.Text = UserSettings(0)
        Default_UserSetting1.Text = UserSettings(1)
        Default_UserSetting2.Text = UserSettings(2)
        Default_UserSetting3.Text = UserSettings(3)
        Default_UserSetting4.Text = UserSettings(4)
        Default_UserSetting5.Text = UserSettings(5)
        Default_UserSetting6.Text = UserSettings(6)
        Default_UserSetting7.Text = UserSettings(7)
        Default_UserSetting8.Text = UserSettings(8)
        Default_UserSetting9.Text = UserSettings(9)
        Default_UserSetting10.Text = UserSettings(10)
        Default_UserSetting11.Text = UserSettings(11)


    End Sub

    Private Sub SaveUserSetting(ByVal ValviNixForumConfig As ValviNixCheck.ForumConfig)

        ' The twelve values are joined in index order 0 to 11, each without commas of its own.
        ' This matches the order ShowUserSetting reads them back, so reordering either side mixes
        ' up the fields.
        Dim ForumUserSetting, ForumIDs As String

        '-----------------------------------
        '生成设置
        ForumUserSetting = Replace(Request.Form("Default_UserSetting0"), ",", "") & "," & Replace(Request.Form("Default_UserSetting1"), ",", "") & "," & Replace(Request.Form("Default_UserSetting2"), ",", "") & "," & Replace(Request.Form("Default_UserSetting3"), ",", "") & "," & Replace(Request.Form("Default_UserSetting4"), ",", "") & "," & Replace(Request.Form("Default_UserSetting5"), ",", "") & "," & Replace(Request.Form("Default_UserSetting6"), ",", "") & "," & Replace(Request.Form("Default_UserSetting7"), ",", "") & "," & Replace(Request.Form("Default_UserSetting8"), ",", "") & "," & Replace(Request.Form("Default_UserSetting9"), ",", "") & "," & Replace(Request.Form("Default_UserSetting10"), ",", "") & "," & Replace(Request.Form("Default_UserSetting11"), ",", "")

        ' Single quotes are doubled before the string is handed to ValviNix_UserWealth.
        ForumUserSetting = ForumUserSetting.Replace("'", "''")

        ' With several items selected, Request.Form returns their values joined by commas; with
        ' none selected it returns Nothing.
        ForumIDs = Request.Form("ForumSelected")

        ' Success is logged with the admin's user name and page path before the success transfer;
        ' a False result transfers to the failure message without logging.
        If ValviNixForumConfig.IIxneTroData.ValviNix_UserWealth(IsDefault.Checked, ForumIDs, ForumUserSetting) = True Then

            '插入Log

            ValviNixForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "更新论坛用户积分设置", 1, ValviNixForumConfig.ValviNixUser.UserName, Request.CurrentExecutionFilePath)

            Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=论坛用户积分设置成功！")

        Else

            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=论坛用户积分设置失败！")

        End If

    End Sub

End Class
