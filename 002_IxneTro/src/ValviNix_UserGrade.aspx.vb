Imports System.Web.UI
Imports System.Web.UI.WebControls
''' <summary>
''' Administrator page for user grades: ActionType picks the add control, a delete, the permission
''' control, or by default a grid of editable rows that is saved as a whole on postback.
''' </summary>
Public Class ValviNix_UserGrade
    Inherits System.Web.UI.Page

#Region "Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents MyValviNixUserGrade As System.Web.UI.WebControls.Table
    ''' <summary>
    ''' These two user controls get their ForumConfig, and the permission control also gets its
    ''' data, from Page_Load.
    ''' </summary>
    Protected WithEvents MyValviNixAddGrade As Controls.ValviNixAddGrade
    Protected WithEvents MyValviNixPerss As Controls.ValviNixPerss

    '注意: 以下占位符声明是 Web 窗体设计器所必需的。
    '不要删除或移动它。
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '此处放置初始化页的用户代码
        '不要修改此方法中的代码
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Response.Expires = -1
        Response.ExpiresAbsolute = Now()
        Response.CacheControl = "no-cache"
        ' Each control starts hidden, and only the matching ActionType branch shows one.
        MyValviNixUserGrade.Visible = False
        MyValviNixAddGrade.Visible = False
        MyValviNixPerss.Visible = False

        Dim ValviNixForum As New IxneTro.ValviNixCheck.ForumConfig("未知")
        ' Uses the same access check as the user-class page: the user must be a master and
        ' ValviNixChkMaster must accept the page path, or the request moves to the message page.
        If ValviNixForum.ValviNixUser.Master = False Or ValviNixForum.IIxneTroData.ValviNixChkMaster(Request.CurrentExecutionFilePath.ToString.Replace("'", "").Trim) = False Then
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrType=1")
        Else
            Select Case Request.QueryString("ActionType")
                Case "Add"
                    MyValviNixAddGrade.Visible = True
                    MyValviNixAddGrade.ForumConfig = ValviNixForum
                Case "Del"
                    ' The raw UserGradeID string is passed through unconverted, and here a return
                    ' of 0 counts as success and any other value as failure.
                    If ValviNixForum.IIxneTroData.ValviNix_DelUserGrade(Request.QueryString("UserGradeID")) = 0 Then
                        ValviNixForum.IIxneTroData.ValviNixInsertIntoLog(0, 0, "删除用户等级", 1, ValviNixForum.ValviNixUser.UserName, Request.CurrentExecutionFilePath)
                        Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=删除用户等级成功！")
                    Else
                        Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=删除用户等级失败！")
                    End If
                Case "Perss"
                    MyValviNixPerss.Visible = True
                    MyValviNixPerss.ForumConfig = ValviNixForum
                    ' Permission settings are loaded with the fixed first argument 2 and the raw
                    ' UserGradeID string.
                    MyValviNixPerss.DataSource = ValviNixForum.IIxneTroData.ValviNix_GetUserGroupSetting(2, Request.QueryString("UserGradeID"))
                Case Else
                    ' Only when ActionType is missing or unknown does a postback save the grid;
                    ' the other ActionType values take their own branch whether or not the request
                    ' is a postback.
                    If Me.IsPostBack = True Then
                        '更新用户等级
                        SaveUserGrade(ValviNixForum)
                    Else
                        MyValviNixUserGrade.Visible = True
                        ShowUserGrade(ValviNixForum)
                    End If
            End Select
        End If
        ValviNixForum = Nothing
    End Sub

    ''' <summary>
    ''' Each grade becomes one row of plain HTML inputs with fixed names, so a postback sends every
    ''' field once per row, in row order.
    ''' </summary>
    Private Sub ShowUserGrade(ByVal ValviNixForumConfig As IxneTro.ValviNixCheck.ForumConfig)
        '取得用户等级
        Dim UserGrades As Components.ValviNixUserGrades = ValviNixForumConfig.IIxneTroData.ValviNixUserGrades
        Dim UserGrade As Components.ValviNixUserGrade
        Dim UserGroup As Controls.ValviNixUserGroups
        Dim i As Integer
        Dim TRow As TableRow
        Dim TCell As TableCell
        For i = 0 To UserGrades.Count - 1
            UserGrade = UserGrades.Item(i)
            TRow = New TableRow
            TCell = New TableCell
            TCell.Height = Unit.Pixel(25)
            TCell.HorizontalAlign = HorizontalAlign.Center
            ' The hidden UserGradeID in each row pairs that row's edited values with its grade
            ' when they are posted back.
            TCell.Text = "<input type=""hidden"" value=""" + CStr(UserGrade.UserGradeID) + """ name=""UserGradeID""><input size=20 value=""" + UserGrade.UserGradeName + """ name=""UserGradeName"" type=text>"
            TRow.Cells.Add(TCell)

            TCell = New TableCell
            TCell.Height = Unit.Pixel(25)
            TCell.HorizontalAlign = HorizontalAlign.Center
            TCell.Text = "<input size=10 value=""" + CStr(UserGrade.UserGrade) + """ name=""UserGrade"" type=text>"
            TRow.Cells.Add(TCell)

            TCell = New TableCell
            TCell.Height = Unit.Pixel(25)
            TCell.HorizontalAlign = HorizontalAlign.Center
            TCell.Text = "<input size=5 value=""" + CStr(UserGrade.LeastPost) + """ name=""LeastPost"" type=text>"
            TRow.Cells.Add(TCell)

            TCell = New TableCell
            TCell.Height = Unit.Pixel(25)
            TCell.HorizontalAlign = HorizontalAlign.Center
            TCell.Text = "<input size=15 value=""" + UserGrade.UserGradePic + """ name=""UserGradePic"" type=text>"
            TRow.Cells.Add(TCell)

            TCell = New TableCell
            TCell.Height = Unit.Pixel(25)
            TCell.HorizontalAlign = HorizontalAlign.Center
            ' A new group selector for each row is preselected with the grade's UserGroupID and
            ' posts back under the name "UserGroupID", like the other per-row fields.
            UserGroup = New Controls.ValviNixUserGroups
            UserGroup.IsGrade = True
            UserGroup.SelectValue = UserGrade.UserGroupID
            UserGroup.Name = "UserGroupID"
            UserGroup.DataSource = ValviNixForumConfig.IIxneTroData.ValviNixUserGroups
            TCell.Controls.Add(UserGroup)
            TRow.Cells.Add(TCell)

            TCell = New TableCell
            TCell.Height = Unit.Pixel(25)
            TCell.HorizontalAlign = HorizontalAlign.Center
            TCell.Text = "<a href=""ValviNix_UserGrade.aspx?ActionType=Del&UserGradeID=" + CStr(UserGrade.UserGradeID) + """>删除</a> | <a href=""ValviNix_UserGrade.aspx?ActionType=Perss&UserGradeID=" + CStr(UserGrade.UserGradeID) + """>权限</a>"
            TRow.Cells.Add(TCell)

            ' AddAt(2) puts each new row at index 2, above the rows added before it, so grades A,
            ' B, C display as C, B, A below the table's first two rows; the table needs at least
            ' two existing rows.
            MyValviNixUserGrade.Rows.AddAt(2, TRow)
        Next
    End Sub

    ''' <summary>
    ''' Request.Form joins repeated field names with commas, so two rows with IDs 3 and 5 post
    ''' UserGradeID as "3,5"; the six lists line up by position because every row emits each field
    ''' once.
    ''' </summary>
    Private Sub SaveUserGrade(ByVal ValviNixForumConfig As IxneTro.ValviNixCheck.ForumConfig)
        '更新用户等级
        If ValviNixForumConfig.IIxneTroData.ValviNix_SaveUserGrade(Request.Form("UserGradeID"), Request.Form("UserGradeName"), Request.Form("UserGrade"), Request.Form("LeastPost"), Request.Form("UserGradePic"), Request.Form("UserGroupID")) = True Then
            ValviNixForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "更新用户等级", 1, ValviNixForumConfig.ValviNixUser.UserName, Request.CurrentExecutionFilePath)
            Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=更新用户等级成功！")
        Else
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=更新用户等级失败！")
        End If
    End Sub
End Class
