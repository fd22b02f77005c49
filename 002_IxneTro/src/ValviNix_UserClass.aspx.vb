Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
''' <summary>
''' Administrator page for user classes: on a first request the Action query value picks the add
''' form, the edit form, the list or a delete, and on a postback the same value picks whether the
''' posted form is saved as a new class or as an edit.
''' </summary>
Public Class ValviNix_UserClass
    Inherits System.Web.UI.Page

#Region "Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Posted back as the form field "UserClassName", which AddUserClass and EditUserClass read
    ''' from Request.Form; SingerUserClass fills it with the stored name for editing.
    ''' </summary>
    Protected WithEvents UserClassName As System.Web.UI.WebControls.TextBox
    Protected WithEvents TableAddUserClass As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents TableEditUserClass As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents TableUserClassList As System.Web.UI.WebControls.Table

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
        ' These three settings stop the browser from reusing a cached copy, so each visit rebuilds
        ' the list from current data.
        Response.Expires = -1
        Response.ExpiresAbsolute = Now()
        Response.CacheControl = "no-cache"
        ' All panels start hidden, and each Action branch below turns on only the ones it needs.
        TableAddUserClass.Visible = False
        TableEditUserClass.Visible = False
        TableUserClassList.Visible = False
        ' List rows are rebuilt by UserClassList on each GET and are not kept in view state, so on
        ' a postback the list stays empty and hidden.
        TableUserClassList.EnableViewState = False

        ' The ForumConfig is built with a fixed argument; its ValviNixUser and IIxneTroData
        ' members give the current user and the data calls that every method below receives.
        Dim ValviNixForum As New IxneTro.ValviNixCheck.ForumConfig("未知")
        ' The user must be a master and ValviNixChkMaster must accept the current page path with
        ' apostrophes removed; if either fails, Server.Transfer moves to the message page and ends
        ' this request.
        If ValviNixForum.ValviNixUser.Master = False Or ValviNixForum.IIxneTroData.ValviNixChkMaster(Request.CurrentExecutionFilePath.ToString.Replace("'", "").Trim) = False Then
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrType=1")
        Else
            If IsPostBack = False Then
                TableUserClassList.Visible = True
                Select Case Request.QueryString("Action")
                    Case "Add"
                        TableAddUserClass.Visible = True
                        TableUserClassList.Visible = True
                        UserClassList(ValviNixForum)
                    Case "Edit"
                        TableEditUserClass.Visible = True
                        TableUserClassList.Visible = True
                        ' SingerUserClass runs first so the text box is filled; on a bad or
                        ' unknown ID it transfers away before the list is built.
                        SingerUserClass(ValviNixForum)
                        UserClassList(ValviNixForum)
                    Case "Del"
                        ' A delete happens on a plain GET, and DelUserClass always transfers to
                        ' the message page.
                        DelUserClass(ValviNixForum)
                    Case Else
                        TableAddUserClass.Visible = True
                        UserClassList(ValviNixForum)
                End Select
            Else
                ' A postback with no Action or an unknown Action is saved as an add, which matches
                ' the default GET view showing the add form.
                Select Case Request.QueryString("Action")
                    Case "Add"
                        AddUserClass(ValviNixForum)
                    Case "Edit"
                        EditUserClass(ValviNixForum)
                    Case Else
                        AddUserClass(ValviNixForum)
                End Select
            End If
        End If
        ValviNixForum = Nothing
    End Sub

    ''' <summary>
    ''' Rejects a blank name, saves it, writes a log entry only on success, then transfers to a
    ''' success or failure message.
    ''' </summary>
    Private Sub AddUserClass(ByVal ValviNixForumConfig As IxneTro.ValviNixCheck.ForumConfig)
        '添加论坛门派
        If Request.Form("UserClassName").Trim = "" Then
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=论坛门名称不能为空。,请输入论坛门派名称。")
            Exit Sub
        End If
        Dim UserClass As New Components.UserClass
        ' Apostrophes are removed before saving, so a posted name "O'Neil" is stored as "ONeil".
        UserClass.UserClassName = Request.Form("UserClassName").Trim.Replace("'", "")
        If ValviNixForumConfig.IIxneTroData.ValviNix_AddUserClass(UserClass) = True Then
            ValviNixForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "添加论坛门派", 1, ValviNixForumConfig.ValviNixUser.UserName, Request.CurrentExecutionFilePath)
            Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=添加论坛门派成功！")
        Else
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=发生未知错误。,添加论坛门派失败。")
        End If
    End Sub

    ''' <summary>
    ''' The class ID comes from the query string and the new name from the form; a non-numeric
    ''' UserClassID reaches Convert.ToInt32, which throws FormatException.
    ''' </summary>
    Private Sub EditUserClass(ByVal ValviNixForumConfig As IxneTro.ValviNixCheck.ForumConfig)
        '修改论坛门派
        If Request.Form("UserClassName").Trim = "" Or Request.QueryString("UserClassID") = "" Then
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=你没有指定正确的参数或者：,论坛门名称不能为空。,请输入论坛门派名称。")
            Exit Sub
        End If
        Dim UserClass As New Components.UserClass
        UserClass.UserClassID = Convert.ToInt32(Request.QueryString("UserClassID"))
        UserClass.UserClassName = Request.Form("UserClassName").Trim.Replace("'", "")
        If ValviNixForumConfig.IIxneTroData.ValviNix_EditUserClass(UserClass) = True Then
            ' The log text and the success message both include the saved name wrapped in bold
            ' tags.
            ValviNixForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "修改论坛门派<b>[" + UserClass.UserClassName + "]</b>", 1, ValviNixForumConfig.ValviNixUser.UserName, Request.CurrentExecutionFilePath)
            Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=修改论坛门派<b>[" + UserClass.UserClassName + "]</b>成功！")
        Else
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=发生未知错误。,修改论坛门派失败。")
        End If
    End Sub

    Private Sub DelUserClass(ByVal ValviNixForumConfig As IxneTro.ValviNixCheck.ForumConfig)
        '删除论坛门派
        Dim IsErr As Boolean = False
        ' An empty ID and an ID that ValviNixIsInteger rejects both set IsErr, so the
        ' Convert.ToInt32 below only sees values that pass that check.
        If Request.QueryString("UserClassID") = "" Then
            IsErr = True
        Else
            If ValviNixForumConfig.ValviNixIsInteger(Request.QueryString("UserClassID")) = False Then IsErr = True
        End If
        If IsErr = True Then
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=你没有指定正确的参数。,请指定正确的参数。")
            Exit Sub
        End If
        If ValviNixForumConfig.IIxneTroData.ValviNix_DelUserClass(Convert.ToInt32(Request.QueryString("UserClassID"))) = True Then
            ValviNixForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "删除论坛门派", 1, ValviNixForumConfig.ValviNixUser.UserName, Request.CurrentExecutionFilePath)
            Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=删除论坛门派成功！")
        Else
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=发生未知错误。,删除论坛门派失败。")
        End If
    End Sub

    ''' <summary>
    ''' Adds one single-cell row per class, in collection order; an empty collection adds no rows.
    ''' </summary>
    Private Sub UserClassList(ByVal ValviNixForumConfig As IxneTro.ValviNixCheck.ForumConfig)
        '取得论坛门派列表
        Dim UserClasses As Components.UserClasses = ValviNixForumConfig.IIxneTroData.ValviNix_UserClasses
        Dim i As Integer
        Dim UserClass As Components.UserClass
        Dim TRow As TableRow
        Dim TCell As TableCell
        For i = 0 To UserClasses.Count - 1
            UserClass = UserClasses.Item(i)
            TRow = New TableRow
            TCell = New TableCell
            TCell.Height = Unit.Pixel(25)
            ' For ID 7 this produces the links "ValviNix_UserClass.aspx?Action=Edit&UserClassID=7"
            ' and "...Action=Del&UserClassID=7", followed by the name as raw cell text.
            TCell.Text = "<a href=""ValviNix_UserClass.aspx?Action=Edit&UserClassID=" + CStr(UserClass.UserClassID) + """>修改</a> | <a href=""ValviNix_UserClass.aspx?Action=Del&UserClassID=" + CStr(UserClass.UserClassID) + """>删除</a> | " + UserClass.UserClassName
            TRow.Cells.Add(TCell)
            TableUserClassList.Rows.Add(TRow)
        Next
    End Sub

    ''' <summary>
    ''' Checks the ID in the same way as DelUserClass, then loads that one class into the edit text
    ''' box.
    ''' </summary>
    Private Sub SingerUserClass(ByVal ValviNixForumConfig As IxneTro.ValviNixCheck.ForumConfig)
        '取得指定的论坛门派信息
        Dim IsErr As Boolean = False
        If Request.QueryString("UserClassID") = "" Then
            IsErr = True
        Else
            If ValviNixForumConfig.ValviNixIsInteger(Request.QueryString("UserClassID")) = False Then IsErr = True
        End If
        If IsErr = True Then
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=你没有指定正确的参数。,请指定正确的参数。")
            Exit Sub
        End If
        Dim UserClass As Components.UserClass = ValviNixForumConfig.IIxneTroData.ValviNix_GetSingerUserClass(Convert.ToInt32(Request.QueryString("UserClassID")))
        ' A returned UserClassID of zero or below is treated as not found.
        If UserClass.UserClassID > 0 Then
            UserClassName.Text = UserClass.UserClassName
        Else
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=你没有指定正确的参数。,没有找到你所指定的论坛门派。")
        End If
    End Sub
End Class
