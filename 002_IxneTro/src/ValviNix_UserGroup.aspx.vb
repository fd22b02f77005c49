' Runs the admin page for user groups. Page_Load turns off caching, hides all three panels and
' requires both a master user and a passing ValviNixChkMaster check for this path. It then
' dispatches on the ActionType query value to AddGroup, DelGroup or EditGroup, and falls back to
' the ShowGroup listing. One ForumConfig is built per request and handed to whichever handler
' runs. Errors and results leave through Server.Transfer to ValviNix_Message.aspx, and groups with
' ID 7 or below get no delete link and are refused by DelGroup.
Imports System.Web

Public Class ValviNix_UserGroup
    Inherits System.Web.UI.Page

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents MyValviNixUserGroup As System.Web.UI.WebControls.Table
    Protected WithEvents MyValviNixEditGroup As IxneTro.Controls.ValviNixPerss
    Protected WithEvents MyValviNixAddGroup As IxneTro.Controls.ValviNixPerss

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Expires -1, an absolute expiry of now and no-cache together ask browsers and proxies not
        ' to reuse a stored copy, so the list reflects recent edits and deletions.
        System.Web.HttpContext.Current.Response.Expires = -1
        System.Web.HttpContext.Current.Response.ExpiresAbsolute = Now() '   设置页面失效性立即产生
        System.Web.HttpContext.Current.Response.CacheControl = "no-cache" ' HTTP1.1客户端不缓存

        '-------
        MyValviNixUserGroup.Visible = False
        MyValviNixEditGroup.Visible = False
        MyValviNixAddGroup.Visible = False

        Dim ValviNixForumConfig As New ValviNixCheck.ForumConfig("未知")

        '--判断用户是否管理员
        If ValviNixForumConfig.ValviNixUser.Master = False Or ValviNixForumConfig.IIxneTroData.ValviNixChkMaster(Request.CurrentExecutionFilePath.ToString.Replace("'", "").Trim) = False Then

            ' Server.Transfer ends execution of this request, so none of the action handlers run
            ' for a rejected user.
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrType=1")

        Else

            '----

            Dim Action As String

            ' The comparisons below are case-sensitive; a missing or unrecognised ActionType shows
            ' the group list.
            Action = System.Web.HttpContext.Current.Request.QueryString("ActionType")

            If Action = "Add" Then

                Call AddGroup(ValviNixForumConfig)

            ElseIf Action = "Del" Then

                Call DelGroup(ValviNixForumConfig)

            ElseIf Action = "Edit" Then

                Call EditGroup(ValviNixForumConfig)

            Else
                '显示组
                Call ShowGroup(ValviNixForumConfig)

            End If

        End If

        ValviNixForumConfig = Nothing

    End Sub
    ''' <summary>
    ''' Adds one row per group with four cells: the HTML-encoded name, the member count from
    ''' ValviNix_CountUser, the edit/delete links, and a link to the user search filtered by this
    ''' group.
    ''' </summary>
    Private Sub ShowGroup(ByVal ValviNixForumConfig As ValviNixCheck.ForumConfig)

        MyValviNixUserGroup.Visible = True

        Dim ValviNixUserGroup As Components.ValviNixUserGroup

        Dim ValviNixUserGroups As Components.ValviNixUserGroups

        ValviNixUserGroups = ValviNixForumConfig.IIxneTroData.ValviNixUserGroups

        Dim i As Integer

        For i = 0 To ValviNixUserGroups.Count - 1

            ValviNixUserGroup = CType(ValviNixUserGroups(i), Components.ValviNixUserGroup)

            Dim TmpTableRow As New System.Web.UI.WebControls.TableRow

            Dim TmpTableCell As New System.Web.UI.WebControls.TableCell
            TmpTableCell.Height = System.Web.UI.WebControls.Unit.Pixel(25)
            TmpTableCell.HorizontalAlign = System.Web.UI.WebControls.HorizontalAlign.Center

            TmpTableCell.Text = HttpUtility.HtmlEncode(ValviNixUserGroup.UserGroupName)

            TmpTableRow.Cells.Add(TmpTableCell)

            TmpTableCell = New System.Web.UI.WebControls.TableCell
            TmpTableCell.Height = System.Web.UI.WebControls.Unit.Pixel(25)
            TmpTableCell.HorizontalAlign = System.Web.UI.WebControls.HorizontalAlign.Center

            TmpTableCell.Text = ValviNixForumConfig.IIxneTroData.ValviNix_CountUser(ValviNixUserGroup.UserGroupID)

            TmpTableRow.Cells.Add(TmpTableCell)

            TmpTableCell = New System.Web.UI.WebControls.TableCell
            TmpTableCell.Height = System.Web.UI.WebControls.Unit.Pixel(25)
            TmpTableCell.HorizontalAlign = System.Web.UI.WebControls.HorizontalAlign.Center

            '---
            Dim GroupNameParam As String = HttpUtility.HtmlEncode(Server.UrlEncode(ValviNixUserGroup.UserGroupName))

            ' Only groups above 7 get a delete link, which matches the refusal in DelGroup.
            If ValviNixUserGroup.UserGroupID > 7 Then

                TmpTableCell.Text = "<a href=""ValviNix_UserGroup.aspx?ActionType=Edit&UserGroupID=" & ValviNixUserGroup.UserGroupID & "&UserGroupName=" & GroupNameParam & """>编辑</a> | <a href=""ValviNix_UserGroup.aspx?ActionType=Del&UserGroupID=" & ValviNixUserGroup.UserGroupID & """>删除</a>"

            Else

                TmpTableCell.Text = "<a href=""ValviNix_UserGroup.aspx?ActionType=Edit&UserGroupID=" & ValviNixUserGroup.UserGroupID & "&UserGroupName=" & GroupNameParam & """>编辑</a>"

            End If

            TmpTableRow.Cells.Add(TmpTableCell)

            TmpTableCell = New System.Web.UI.WebControls.TableCell
            TmpTableCell.Height = System.Web.UI.WebControls.Unit.Pixel(25)
            TmpTableCell.HorizontalAlign = System.Web.UI.WebControls.HorizontalAlign.Center

            TmpTableCell.Text = "<a href=""ValviNix_User.aspx?ActionType=UserSearch&SearchType=11&UserGroupID=" & ValviNixUserGroup.UserGroupID & """>列出所有用户</a>"

            TmpTableRow.Cells.Add(TmpTableCell)

            MyValviNixUserGroup.Rows.Add(TmpTableRow)

        Next

    End Sub
    ''' <summary>
    ''' Rejects a missing or non-integer UserGroupID. Otherwise it feeds the edit control one
    ''' comma-joined string: the group's settings, then the ID, then the name from the query string,
    ''' e.g. settings followed by ",12,Team".
    ''' </summary>
    Private Sub EditGroup(ByVal ValviNixForumConfig As ValviNixCheck.ForumConfig)

        ' MustBeNumber stays False only when the ID is present and passes ValviNixIsInteger.
        Dim MustBeNumber As Boolean

        If Request.QueryString("UserGroupID") = "" Then

            MustBeNumber = True

        ElseIf ValviNixForumConfig.ValviNixIsInteger(Request.QueryString("UserGroupID")) = False Then

            MustBeNumber = True

        End If

        If MustBeNumber = True Then

            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=请指定正确的参数！")

        Else

            MyValviNixEditGroup.Visible = True

            MyValviNixEditGroup.ForumConfig = ValviNixForumConfig
            MyValviNixEditGroup.DataSource = CType(ValviNixForumConfig.IIxneTroData.ValviNix_GetUserGroupSetting(1, CType(Request.QueryString("UserGroupID"), Int32)), String) & "," & Request.QueryString("UserGroupID") & "," & Request.QueryString("UserGroupName")

        End If

    End Sub
    ''' <summary>
    ''' Prefills the add form with the same call EditGroup uses, but with the group ID fixed at 4
    ''' and no ID or name appended.
    ''' </summary>
    Private Sub AddGroup(ByVal ValviNixForumConfig As ValviNixCheck.ForumConfig)

        MyValviNixAddGroup.Visible = True
        MyValviNixAddGroup.ForumConfig = ValviNixForumConfig
        MyValviNixAddGroup.DataSource = CType(ValviNixForumConfig.IIxneTroData.ValviNix_GetUserGroupSetting(1, 4), String)

    End Sub
    ''' <summary>
    ''' Checks run in order: missing, non-integer, then 7 or below. Because of this order, the CType
    ''' conversion only sees strings that already passed ValviNixIsInteger. For example, "5" gets
    ''' the default-group message, while "12" goes on to deletion.
    ''' </summary>
    Private Sub DelGroup(ByVal ValviNixForumConfig As ValviNixCheck.ForumConfig)

        Dim Err As Boolean = False

        Dim M_Mes As String

        If Request.QueryString("UserGroupID") = "" Then

            Err = True

            M_Mes = "请指定正确的参数。"

        ElseIf ValviNixForumConfig.ValviNixIsInteger(Request.QueryString("UserGroupID")) = False Then

            Err = True

            M_Mes = "请指定正确的参数。"

        ElseIf CType(Request.QueryString("UserGroupID"), System.Int32) <= 7 Then

            Err = True

            M_Mes = "默认用户组不允许删除。"

        End If

        If Err = True Then

            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & M_Mes)

        Else

            ' On success the deletion is logged with the current user name and page path before
            ' the success message; a False result sends the error message instead.
            If ValviNixForumConfig.IIxneTroData.ValviNix_DelUserGroup(Request.QueryString("UserGroupID")) = True Then

                '插入Log

                ValviNixForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "删除<b>" & Request.QueryString("UserGroupID") & "</b>用户组", 1, ValviNixForumConfig.ValviNixUser.UserName, Request.CurrentExecutionFilePath)

                HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=删除<b>" & Request.QueryString("UserGroupID") & "</b>用户组成功！")

            Else

                HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=发生未知错误。,删除<b>" & Request.QueryString("UserGroupID") & "</b>用户组失败。")

            End If

        End If

    End Sub
End Class
