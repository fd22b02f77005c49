''' <summary>
''' Admin page for forum users: on each load it turns off caching, hides its panels and builds one
''' ForumConfig, then lets the request go on only when the current user is a master and the trimmed,
''' quote-stripped page path passes ValviNixChkMaster; anyone else is transferred to the message
''' page. The ActionType query value then picks one branch: a preset user listing, the edit control
''' for a named user, a forum tree marked with one user's permissions, a data repair for a named
''' user, or by default the advanced search form and its postback. The branches show only the panels
''' they fill and hand the same config object to the user controls they drive.
''' </summary>
Public Class ValviNix_User
    Inherits System.Web.UI.Page

    Protected WithEvents LitForum_Name As System.Web.UI.WebControls.Literal
    Protected WithEvents HY24HLogin As System.Web.UI.WebControls.HyperLink
    Protected WithEvents HYAll As System.Web.UI.WebControls.HyperLink
    Protected WithEvents HY24HReg As System.Web.UI.WebControls.HyperLink
    Protected WithEvents HYWaitFor As System.Web.UI.WebControls.HyperLink
    Protected WithEvents HYMaster As System.Web.UI.WebControls.HyperLink
    Protected WithEvents HYLock3 As System.Web.UI.WebControls.HyperLink
    Protected WithEvents HYLock As System.Web.UI.WebControls.HyperLink
    Protected WithEvents UserPermissionName As System.Web.UI.WebControls.Literal
    Protected WithEvents UserPermission As System.Web.UI.WebControls.Table
    Protected WithEvents MyValviNixUserModify As IxneTro.Controls.ValviNixUserModify
    Protected WithEvents MyValviNixUserList As IxneTro.Controls.ValviNixUserList
    Protected WithEvents MyValviNixUserGrades As IxneTro.Controls.ValviNixUserGrades
    Protected WithEvents TableAdvSearch As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents Submit_Search As System.Web.UI.WebControls.Button
    Protected WithEvents HYTop100 As System.Web.UI.WebControls.HyperLink
    Protected WithEvents HYEnd100 As System.Web.UI.WebControls.HyperLink
    Protected WithEvents MyValviNixUserGroups As IxneTro.Controls.ValviNixUserGroups
    Protected WithEvents HYSpecilUser As System.Web.UI.WebControls.HyperLink
    Protected WithEvents HYUnitUser As System.Web.UI.WebControls.HyperLink

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    '以下占位符声明是 Web 窗体设计器所必需的。
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Web 窗体设计器要求该调用。
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Expires -1, an absolute expiry of now and no-cache together keep browsers and proxies
        ' from serving a stale copy of these admin listings.
        Response.Expires = -1
        Response.ExpiresAbsolute = Now()
        Response.CacheControl = "no-cache"
        ' Every panel starts hidden, so the branch chosen below decides which one, if any, appears
        ' on this request.
        TableAdvSearch.Visible = False
        MyValviNixUserList.Visible = False
        MyValviNixUserModify.Visible = False
        UserPermission.Visible = False
        Dim ValviNixForumConfig As New ValviNixCheck.ForumConfig("未知")
        ' The first Default_Info entry of the config fills the heading literal.
        LitForum_Name.Text = ValviNixForumConfig.CIxneTro.Default_Info(0)
        ' Or, unlike OrElse, evaluates both sides, so ValviNixChkMaster still runs for users who
        ' are not masters; failing either test ends in the ErrType=1 message.
        If ValviNixForumConfig.ValviNixUser.Master = False Or ValviNixForumConfig.IIxneTroData.ValviNixChkMaster(Request.CurrentExecutionFilePath.ToString.Replace("'", "").Trim()) = False Then
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrType=1")
        Else
            ' A missing ActionType is Nothing, which VB compares equal to an empty string, so it
            ' matches no named case and falls through to the advanced search.
            Select Case Request.QueryString("ActionType")
                Case "UserSearch"
                    Call UserSearch(ValviNixForumConfig)
                Case "UserModify"
                    MyValviNixUserModify.Visible = True
                    MyValviNixUserModify.ForumConfig = ValviNixForumConfig
                    ' UserName must be present in the query string; single quotes are stripped
                    ' before the name reaches the edit control.
                    MyValviNixUserModify.ModifyUserName = Request.QueryString("UserName").Replace("'", "")
                Case "UserPermission"
                    Call ShowUserPermission(ValviNixForumConfig)
                Case "UserForumPermission"
                Case "FixUserData"
                    Call FixUserData(ValviNixForumConfig)
                Case Else
                    Call ShowAdvResult(ValviNixForumConfig)
            End Select
        End If
        ValviNixForumConfig = Nothing
    End Sub

    ''' <summary>
    ''' SearchType arrives as a string and is compared numerically with each case; a value outside 1
    ''' to 10 matches nothing, so no link is highlighted and no list is shown.
    ''' </summary>
    Private Sub UserSearch(ByVal ValviNixForumConfig As ValviNixCheck.ForumConfig)
        Select Case Request.QueryString("SearchType")
            ' Each case colours its own preset link red and passes the same number to ShowResult;
            ' for example, SearchType=3 reddens HYEnd100 and calls ShowResult(3).
            Case 1
                HYAll.ForeColor = Drawing.Color.Red
                Call ShowResult(1, ValviNixForumConfig)
            Case 2
                HYTop100.ForeColor = Drawing.Color.Red
                Call ShowResult(2, ValviNixForumConfig)
            Case 3
                HYEnd100.ForeColor = Drawing.Color.Red
                Call ShowResult(3, ValviNixForumConfig)
            Case 4
                HY24HLogin.ForeColor = Drawing.Color.Red
                Call ShowResult(4, ValviNixForumConfig)
            Case 5
                Call ShowResult(5, ValviNixForumConfig)
                HY24HReg.ForeColor = Drawing.Color.Red
            Case 6
                HYWaitFor.ForeColor = Drawing.Color.Red
                Call ShowResult(6, ValviNixForumConfig)
            Case 7
                HYMaster.ForeColor = Drawing.Color.Red
                Call ShowResult(7, ValviNixForumConfig)
            Case 8
                HYLock3.ForeColor = Drawing.Color.Red
                Call ShowResult(8, ValviNixForumConfig)
            Case 9
                HYLock.ForeColor = Drawing.Color.Red
                Call ShowResult(9, ValviNixForumConfig)
            Case 10
                HYSpecilUser.ForeColor = Drawing.Color.Red
                Call ShowResult(10, ValviNixForumConfig)
        End Select
    End Sub

    ''' <summary>
    ''' Resolves the page number, then binds the user list to ValviNixUserResult for the given
    ''' preset type, using Default_Setting(32) as the page size.
    ''' </summary>
    Private Sub ShowResult(ByVal SearchType As Byte, ByVal ValviNixForumConfig As ValviNixCheck.ForumConfig)
        Dim CurPage As Integer
        ' A missing Page is Nothing, which equals "" here, so both an absent and an empty value
        ' fall back to page 1; Page=abc fails ValviNixIsInteger and also gives 1, while Page=4
        ' gives 4.
        If Request.QueryString("Page") = "" Then
            CurPage = 1
        ElseIf ValviNixForumConfig.ValviNixIsInteger(Request.QueryString("Page")) = False Then
            CurPage = 1
        Else
            CurPage = CInt(Request.QueryString("Page"))
        End If
        MyValviNixUserList.Visible = True
        MyValviNixUserList.ForumConfig = ValviNixForumConfig
        MyValviNixUserList.DataSource = ValviNixForumConfig.IIxneTroData.ValviNixUserResult(SearchType, CurPage, CInt(ValviNixForumConfig.CIxneTro.Default_Setting(32)))
    End Sub

    ''' <summary>
    ''' Handles three states: a first visit shows the search form with its group and grade lists
    ''' filled; a postback not raised by Submit_Search shows the list again with only its config
    ''' set; a postback from that button builds the criteria from the form and runs the search.
    ''' </summary>
    Private Sub ShowAdvResult(ByVal ValviNixForumConfig As ValviNixCheck.ForumConfig)
        If IsPostBack = False Then
            TableAdvSearch.Visible = True
            MyValviNixUserGroups.DataSource = ValviNixForumConfig.IIxneTroData.ValviNixUserGroups()
            MyValviNixUserGrades.DataSource = ValviNixForumConfig.IIxneTroData.ValviNixUserGrades()
        ElseIf Request.Form(Submit_Search.UniqueID) = "" Then
            MyValviNixUserList.Visible = True
            MyValviNixUserList.ForumConfig = ValviNixForumConfig
        Else
            Dim CurPage As Integer
            Dim ValviNixUserSearch As New IxneTro.Components.ValviNixUserSearch
            ' MaxList and each *Search value are set only when posted non-empty, leaving
            ' ValviNixUserSearch's own values otherwise; the group, grade and *Num fields are
            ' converted directly, so an empty or non-numeric value, or a CByte value outside 0 to
            ' 255, raises a conversion error.
            If Request.Form("MaxList") <> "" Then ValviNixUserSearch.MaxList = CInt(Request.Form("MaxList"))
            ValviNixUserSearch.UserName = Request.Form("UserName")
            ' ChkUserName becomes 1 only when the posted value is numerically 1, so "1" and "1.0"
            ' both give 1 and any other number gives 0.
            If CDbl(Request.Form("ChkUserName")) = 1 Then
                ValviNixUserSearch.ChkUserName = 1
            Else
                ValviNixUserSearch.ChkUserName = 0
            End If
            ValviNixUserSearch.UserGroupID = CInt(Request.Form("ValviNixUserGroup"))
            ValviNixUserSearch.UserGrade = CByte(Request.Form("ValviNixUserGrade"))
            ' Single quotes are stripped from each of these free-text filters before they are
            ' stored in the criteria.
            ValviNixUserSearch.UserEmail = Request.Form("UserEmail").Replace("'", "")
            ValviNixUserSearch.UserIM = Request.Form("UserIM").Replace("'", "")
            ValviNixUserSearch.UserLastIP = Request.Form("UserLastIP").Replace("'", "")
            ValviNixUserSearch.UserTitle = Request.Form("UserTitle").Replace("'", "")
            ValviNixUserSearch.UserSign = Request.Form("UserSign").Replace("'", "")
            ValviNixUserSearch.UserReal = Request.Form("UserReal").Replace("'", "")
            ValviNixUserSearch.LoginNum = CByte(Request.Form("LoginNum"))
            If Request.Form("LoginSearch") <> "" Then ValviNixUserSearch.LoginSearch = CInt(Request.Form("LoginSearch"))
            ValviNixUserSearch.NotLoginNum = CByte(Request.Form("NotLoginNum"))
            If Request.Form("NotLoginSearch") <> "" Then ValviNixUserSearch.NotLoginSearch = CInt(Request.Form("NotLoginSearch"))
            ValviNixUserSearch.RegNum = CByte(Request.Form("RegNum"))
            If Request.Form("RegSearch") <> "" Then ValviNixUserSearch.RegSearch = CInt(Request.Form("RegSearch"))
            ValviNixUserSearch.PostNum = CByte(Request.Form("PostNum"))
            If Request.Form("PostSearch") <> "" Then ValviNixUserSearch.PostSearch = CInt(Request.Form("PostSearch"))
            ' Same page rule as in ShowResult: empty or non-integer becomes 1.
            If Request.QueryString("Page") = "" Then
                CurPage = 1
            ElseIf ValviNixForumConfig.ValviNixIsInteger(Request.QueryString("Page")) = False Then
                CurPage = 1
            Else
                CurPage = CInt(Request.QueryString("Page"))
            End If
            MyValviNixUserList.Visible = True
            MyValviNixUserList.ForumConfig = ValviNixForumConfig
            ' This overload of ValviNixUserResult takes the criteria object in place of a preset
            ' type, with the same page and page size.
            MyValviNixUserList.DataSource = ValviNixForumConfig.IIxneTroData.ValviNixUserResult(ValviNixUserSearch, CurPage, CInt(ValviNixForumConfig.CIxneTro.Default_Setting(32)))
        End If
    End Sub

    ''' <summary>
    ''' Writes the whole forum tree into one table cell: each forum is indented by one full-width
    ''' space per depth level, gets a Plus icon if it has children or a Nofollow icon if not, links
    ''' to UserForumPermission, turns red when UserPermission returns True for this UserID with
    ''' argument 3, and is bold when top-level; for example, a depth-2 forum with 3 children shows
    ''' two spaces, the Plus icon, its name and "（3）".
    ''' </summary>
    Private Sub ShowUserPermission(ByVal ValviNixForumConfig As ValviNixCheck.ForumConfig)
        UserPermission.Visible = True
        ' The name is HTML-encoded before it goes into the literal.
        UserPermissionName.Text = Server.HtmlEncode(Request.QueryString("UserName"))
        Dim ValviNixForum As IxneTro.Components.ValviNixForum
        Dim ValviNixForums As IxneTro.Components.ValviNixForumGroups
        Dim i, c As Integer
        ' One row and one cell serve the whole loop, so all forums accumulate in a single cell
        ' that is added once afterwards; an empty forum list still adds one empty row.
        Dim Row As New System.Web.UI.WebControls.TableRow
        Dim Cell As New System.Web.UI.WebControls.TableCell
        Dim Permission As Boolean
        ValviNixForums = ValviNixForumConfig.IIxneTroData.GetAllForum("")
        For i = 0 To ValviNixForums.Count - 1
            ValviNixForum = CType(ValviNixForums.Item(i), IxneTro.Components.ValviNixForum)
            If ValviNixForum.ForumDepth > 0 Then
                For c = 1 To ValviNixForum.ForumDepth
                    Cell.Text &= "　"
                Next
            End If
            If ValviNixForum.ForumChild > 0 Then
                Cell.Text &= "<img src=""" & ValviNixForumConfig.ValviNixSkin.NomalPath & "Plus.gif"">"
            Else
                Cell.Text &= "<img src=""" & ValviNixForumConfig.ValviNixSkin.NomalPath & "Nofollow.gif"">"
            End If
            ' UserID is converted with CInt here, so it must be a numeric query value; the link
            ' below URL-encodes the raw value.
            Permission = ValviNixForumConfig.IIxneTroData.UserPermission(ValviNixForum.ForumID, CInt(Request.QueryString("UserID")), 3)
            If ValviNixForum.ParentID = 0 Then Cell.Text &= "<B>"
            Cell.Text &= "<a href=""ValviNix_User.aspx?ActionType=UserForumPermission&ForumID=" & ValviNixForum.ForumID & "&UserID=" & Server.UrlEncode(Request.QueryString("UserID")) & """>"
            If Permission = True Then Cell.Text &= "<Font Color=Red>"
            Cell.Text &= ValviNixForum.ForumName
            If Permission = True Then Cell.Text &= "</Font>"
            Permission = False
            Cell.Text &= "</a>"
            If ValviNixForum.ForumChild > 0 Then Cell.Text &= "（" & ValviNixForum.ForumChild & "）"
            If ValviNixForum.ParentID = 0 Then Cell.Text &= "</B>"
            Cell.Text &= "<br>"
        Next
        Row.Cells.Add(Cell)
        UserPermission.Rows.Add(Row)
    End Sub

    ''' <summary>
    ''' Needs a UserName, stops when the name is not found, then repairs the user's data, logs a
    ''' successful repair and transfers to a success or failure message.
    ''' </summary>
    Private Sub FixUserData(ByVal ValviNixForumConfig As ValviNixCheck.ForumConfig)
        If Request.QueryString("UserName") = "" Then
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=请指定正确的参数。")
            Exit Sub
        End If
        ' A True result leads to the "user not found" message, so True here means no such user
        ' exists.
        If ValviNixForumConfig.IIxneTroData.ValviNixChkUserVoid(Request.QueryString("UserName").Replace("'", ""), "", 0) Then
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=找不到该用户，误删用户需要重新用原来的名字注册才可以修复数据。")
            Exit Sub
        End If
        If ValviNixForumConfig.IIxneTroData.ValviNixFixUserData(Request.QueryString("UserName").Replace("'", "")) Then
            ' The log entry records the HTML-encoded target name, the acting master's user name
            ' and this page's path.
            ValviNixForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "修复用户<b>" & Server.HtmlEncode(Request.QueryString("UserName")) & "</b>的数据", 1, ValviNixForumConfig.ValviNixUser.UserName, Request.CurrentExecutionFilePath)
            ' The name is HTML-encoded first and then URL-encoded, so it survives as part of the
            ' SucMessages query value passed to the message page.
            Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=修复用户<b>" & Server.UrlEncode(Server.HtmlEncode(Request.QueryString("UserName"))) & "</b>的数据成功！")
        Else
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=发生未知错误。,修复用户<b>" & Server.UrlEncode(Server.HtmlEncode(Request.QueryString("UserName"))) & "</b>的数据失败。")
        End If
    End Sub

End Class
