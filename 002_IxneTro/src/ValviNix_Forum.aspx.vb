Imports System.Web.UI.WebControls

''' <summary>
''' Admin page for the forum tree: a no-postback request shows one panel chosen by the ActionType
''' query value, and a postback saves that panel's form; every successful change reports through
''' ValviNix_Message.aspx.
''' </summary>
Public Class ValviNix_Forum
    Inherits System.Web.UI.Page

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: 以下占位符声明是 Web 窗体设计器所必需的。
    '不要删除或移动该占位符声明。
    Private designerPlaceholderDeclaration As System.Object
    ''' <summary>
    ''' Shows the site name, taken from the first entry of Default_Info on each load.
    ''' </summary>
    Protected WithEvents LitForum_Name As System.Web.UI.WebControls.Literal
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '  Web 窗体设计器生成的代码
        InitializeComponent()
    End Sub

#End Region
    ''' <summary>
    ''' The five tables below are the panels; Page_Load hides all of them and shows only the one for
    ''' the current ActionType.
    ''' </summary>
    Protected WithEvents TableAddForum As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents Submit_AddForum As System.Web.UI.WebControls.Button
    Protected WithEvents TableForumList As System.Web.UI.WebControls.Table
    Protected WithEvents TableEdit As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents EditForumName As System.Web.UI.WebControls.TextBox
    Protected WithEvents EditForumReadme As System.Web.UI.WebControls.TextBox
    Protected WithEvents EditForumPic As System.Web.UI.WebControls.TextBox
    Protected WithEvents Button1 As System.Web.UI.WebControls.Button
    ''' <summary>
    ''' Jump-forum and skin pickers that ValviNix_GetSingerForum preselects from the stored forum;
    ''' their posted values come back as EditParentID and EditSkinID.
    ''' </summary>
    Protected WithEvents MyEditValviNixJumpForum As IxneTro.Controls.ValviNixJumpForum
    Protected WithEvents MyEditValviNixSkinList As IxneTro.Controls.ValviNixSkinList

    Protected WithEvents TableClassOrder As System.Web.UI.WebControls.Table
    Protected WithEvents TableForumOrders As System.Web.UI.WebControls.Table
    Protected WithEvents LitForumOrders As System.Web.UI.WebControls.Literal
    ''' <summary>
    ''' Builds a fresh ForumConfig per request and passes it to every helper, so none of them holds
    ''' state between requests.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置用户代码以初始化页面
        Response.Expires = -1
        Response.ExpiresAbsolute = Now()

        Response.CacheControl = "no-cache"

        ' Every panel starts hidden so only the branch chosen below makes one visible; the Del
        ' branch shows none because it always transfers away.
        TableAddForum.Visible = False
        TableForumList.Visible = False
        TableEdit.Visible = False
        TableClassOrder.Visible = False
        TableForumOrders.Visible = False
        '打开论坛配置文件
        Dim ValviNixForumConfig As IxneTro.ValviNixCheck.ForumConfig = New IxneTro.ValviNixCheck.ForumConfig("未知")

        '赋值网站名称
        LitForum_Name.Text = ValviNixForumConfig.CIxneTro.Default_Info(0)


        ' Both tests run because VB's Or does not short-circuit: the user must have Master set,
        ' and ValviNixChkMaster must accept the current path with apostrophes removed, or the
        ' request goes to the error message page.
        If ValviNixForumConfig.ValviNixUser.Master = False Or ValviNixForumConfig.IIxneTroData.ValviNixChkMaster(Request.CurrentExecutionFilePath.ToString.Replace("'", "").Trim) = False Then
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrType=1")
        Else
            '如果不是回发
            If IsPostBack = False Then
                ' First visit: the query value picks which panel to fill; an empty or unrecognised
                ' value, including the Mode link built in ForumList, falls through to the full
                ' list.
                Dim ActionType As String = Request.QueryString("ActionType")
                If ActionType = "Add" Then  '显示添加论坛的页面
                    TableAddForum.Visible = True
                ElseIf ActionType = "Edit" Then '显示编辑的界面
                    TableEdit.Visible = True
                    ValviNix_GetSingerForum(ValviNixForumConfig)
                ElseIf ActionType = "ClassOrders" Then
                    TableClassOrder.Visible = True
                    ValviNix_GetClassOrders(ValviNixForumConfig)
                ElseIf ActionType = "ForumOrders" Then
                    TableForumOrders.Visible = True
                    ValviNix_GetForumOrders(ValviNixForumConfig)
                ElseIf ActionType = "Del" Then '删除论坛
                    ValviNix_DelForum(ValviNixForumConfig)
                Else
                    TableForumList.Visible = True
                    ForumList(ValviNixForumConfig)
                End If
            Else
                ' Postback: the same query value, kept in the form's action URL, picks the save
                ' routine; Del and unknown values do nothing here.
                Dim ActionType As String = Request.QueryString("ActionType")
                If ActionType = "Add" Then
                    ValviNix_AddForum(ValviNixForumConfig)
                ElseIf ActionType = "Edit" Then
                    ValviNix_EditForum(ValviNixForumConfig)
                ElseIf ActionType = "ClassOrders" Then
                    ValviNix_SaveClassOrders(ValviNixForumConfig)
                ElseIf ActionType = "ForumOrders" Then
                    ValviNix_SaveForumOrders(ValviNixForumConfig)
                End If
            End If
        End If


        ' Drops the reference only; this line is reached just when no helper has called
        ' Server.Transfer, which ends the request.
        ValviNixForumConfig = Nothing
    End Sub

    ''' <summary>
    ''' Validates the add form, builds a forum from the posted fields, saves it, writes an admin log
    ''' entry and reports the outcome.
    ''' </summary>
    Private Sub ValviNix_AddForum(ByVal ValviNixForumConfig As IxneTro.ValviNixCheck.ForumConfig)


        Dim ErrType As Boolean = False
        Dim ErrMessage As String
        ' Both checks run, so an empty name and an empty readme give both messages joined in one
        ' string; appending to the still-Nothing message works because VB treats Nothing as an
        ' empty string.
        If Request.Form("NewForumName").Trim = "" Then
            ErrType = True
            ErrMessage = "论坛名称不能为空。"
        End If

        If Request.Form("NewForumReadme").Trim = "" Then
            ErrType = True
            ErrMessage += "论坛介绍不能为空，请输入少于255个英文字符或者少于122个中文字符的介绍。"
        End If

        If ErrType Then
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & ErrMessage)
        Else
            Dim ValviNixForum As New Components.ValviNixForum
            ' Apostrophes are removed from the name and picture path but doubled in the readme, so
            ' "it's" is saved as "its" in the name and as "it''s" in the readme.
            ValviNixForum.ForumName = Request.Form("NewForumName").Trim.Replace("'", "")
            ValviNixForum.ForumReadme = Request.Form("NewForumReadme").Trim.Replace("'", "''")

            ' CInt and CShort throw on non-numeric text, so the parent and skin pickers must post
            ' numbers.
            ValviNixForum.ParentID = CInt(Request.Form("NewParentID"))
            ValviNixForum.SkinID = CShort(Request.Form("NewSkinID"))
            ValviNixForum.ForumPic = Request.Form("NewForumPic").Trim.Replace("'", "")

            If ValviNixForumConfig.IIxneTroData.ValviNix_AddForum(ValviNixForum) Then
                ' GetAllForum is called with the skin path after each successful save, before the
                ' log entry; its return value is not used here.
                ValviNixForumConfig.IIxneTroData.GetAllForum(ValviNixForumConfig.ValviNixSkin.NomalPath)
                ValviNixForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "添加论坛版面<b>[" & Server.HtmlEncode(ValviNixForum.ForumName) & "]</b>", 1, ValviNixForumConfig.ValviNixUser.UserName, Request.CurrentExecutionFilePath)
                ' The name is HTML-encoded for display and then URL-encoded so it survives as a
                ' query value: "A&B" becomes "A&amp;B" and then "A%26amp%3bB".
                Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=添加论坛版面<b>[" & Server.UrlEncode(Server.HtmlEncode(ValviNixForum.ForumName)) & "]</b>成功！")
            Else
                Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=发生未知错误。,添加论坛版面<b>[" & Server.UrlEncode(Server.HtmlEncode(ValviNixForum.ForumName)) & "]</b>失败。")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Renders the forum tree as three rows per forum: a spacer, a row with the name cell and the
    ''' configuration links, and a row of maintenance links.
    ''' </summary>
    Private Sub ForumList(ByVal ValviNixForumConfig As IxneTro.ValviNixCheck.ForumConfig)
        Dim ValviNixForums As Components.ValviNixForumGroups = ValviNixForumConfig.IIxneTroData.GetAllForum("")
        ' The delete links carry this session's key, which a page elsewhere cannot know.
        If Session("DelForumKey") Is Nothing Then Session("DelForumKey") = Guid.NewGuid.ToString("N")
        Dim i As Integer
        Dim m As Integer
        Dim j As Integer

        Dim TC As TableCell
        Dim TR As TableRow
        Dim ValviNixForum As Components.ValviNixForum

        ' Forums are drawn in the order GetAllForum returns them; indentation and icons come from
        ' each item, not from its position.
        For i = 0 To ValviNixForums.Count - 1
            ValviNixForum = CType(ValviNixForums.Item(i), Components.ValviNixForum)

            '分类的论坛
            TR = New TableRow
            TC = New TableCell
            ' The spacer cell spans both columns so it separates one forum's block from the next.
            TC.ColumnSpan = 2
            TC.CssClass = "TableBody3"
            TR.Cells.Add(TC)
            TableForumList.Rows.Add(TR)
            '分类的论坛
            TR = New TableRow
            TC = New TableCell
            ' RowSpan 2 lets the name cell sit beside both link rows of the same forum.
            TC.RowSpan = 2
            '加入空格
            If ValviNixForum.ForumDepth > 0 Then
                ' One full-width space per depth level, so a forum at depth 2 gets two spaces
                ' before its icon.
                For j = 1 To ValviNixForum.ForumDepth
                    TC.Text += "　"
                Next
            End If

            ' A forum with children gets the Plus icon, a leaf gets Nofollow; both come from the
            ' current skin's path.
            If ValviNixForum.ForumChild > 0 Then
                TC.Text += "<img src=""" & ValviNixForumConfig.ValviNixSkin.NomalPath & "Plus.gif"">"
            Else
                TC.Text += "<img src=""" & ValviNixForumConfig.ValviNixSkin.NomalPath & "Nofollow.gif"">"
            End If
            ' Top-level forums (ParentID 0) are wrapped in bold.
            If ValviNixForum.ParentID = 0 Then
                TC.Text += "<B>"
            End If
            TC.Text += ValviNixForum.ForumName
            If ValviNixForum.ForumChild > 0 Then
                ' The child count is shown in full-width brackets, so 3 children give "（3）"; CByte
                ' throws OverflowException for counts above 255.
                TC.Text += "（" & CByte(ValviNixForum.ForumChild).ToString & "）"
            End If
            If ValviNixForum.ParentID = 0 Then
                TC.Text += "</B>"
            End If
            TR.Cells.Add(TC)


            TC = New TableCell
            TC.HorizontalAlign = HorizontalAlign.Right
            ' Add, Edit and the two settings links all pass this forum's ID; Add treats it as the
            ' proposed parent.
            TC.Text += "<a href=ValviNix_Forum.aspx?ActionType=Add&ForumID=" & ValviNixForum.ForumID & ">添加版面</a> | <a href=ValviNix_ForumSetting.aspx?ActionType=ForumMaster&ForumID=" & ValviNixForum.ForumID & ">版主管理</a> | <a href=ValviNix_Forum.aspx?ActionType=Edit&ForumID=" & ValviNixForum.ForumID & ">基本设置</a> | <a href=ValviNix_ForumSetting.aspx?ForumID=" & ValviNixForum.ForumID & ">高级设置</a>"
            TR.Cells.Add(TC)
            TableForumList.Rows.Add(TR)

            TR = New TableRow

            TC = New TableCell
            TC.HorizontalAlign = HorizontalAlign.Right
            ' The extra link appears only when Item(1) converts to 1.
            If CInt(ValviNixForum.Item(1)) = 1 Then '如果为认证，则显示
                TC.Text = "<a href=ValviNix_Forum.aspx?ActionType=Mode&ForumID=" & ValviNixForum.ForumID & ">认证用户</a> | "
            End If

            ' Only top-level forums get a child-sorting link, matching ValviNix_GetForumOrders,
            ' which offers inputs only for non-top-level rows.
            If ValviNixForum.ParentID = 0 Then
                TC.Text += "<a href=ValviNix_Forum.aspx?ActionType=ForumOrders&ForumID=" & ValviNixForum.ForumID & ">版面排序</a> | "
            End If
            TC.Text += "<a href=ValviNix_Update.aspx?ActionType=Update&ForumID=" & ValviNixForum.ForumID & " title=""更新最后回复、帖子数、回复数"">更新数据</a> | " & _
                       "<a href=ValviNix_Update.aspx?Action=DelForum&ForumID=" & ValviNixForum.ForumID & " onclick=""{if(confirm('清空将包括该论坛所有帖子置于回收站，确定清空吗?')){return true;}return false;}"">清空数据</a> | "

            If ValviNixForum.ForumChild = 0 Then
                ' Leaf forums get a real delete link that carries the session key, which
                ' ValviNix_DelForum checks before it deletes anything.
                TC.Text += "<a href=ValviNix_Forum.aspx?ActionType=Del&ForumID=" & ValviNixForum.ForumID & "&Key=" & Session("DelForumKey") & " onclick=""{if(confirm('删除将包括该论坛的所有帖子，确定删除吗?')){return true;}return false;}"">删除版面</a>"
            Else
                ' A forum with children gets a "#" link whose confirm dialog only explains why it
                ' cannot be deleted; neither answer deletes anything.
                TC.Text += "<a href=""#"" onclick=""{if(confirm('该论坛含有下属论坛，必须先删除其下属论坛方能删除本论坛！')){return true;}return false;}"">删除版面</a>"
            End If

            TR.Cells.Add(TC)
            TableForumList.Rows.Add(TR)
        Next


    End Sub

    '获得特定的论坛
    Private Sub ValviNix_GetSingerForum(ByVal ValviNixForumConfig As IxneTro.ValviNixCheck.ForumConfig)
        Dim ErrType As Boolean = False
        Dim ErrMessage As String
        If Request.QueryString("ForumID") = "" Then
            ErrType = True
            ErrMessage = "请指定正确的参数。"
        Else
            If ValviNixForumConfig.ValviNixIsInteger(Request.QueryString("ForumID")) = False Then
                ErrType = True
                ErrMessage = "请指定正确的参数。"
            End If
        End If
        If ErrType Then
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & ErrMessage)
        Else
            ' GetSignerForum's result is used without a null check, so the ID must name an
            ' existing forum.
            Dim ValviNixForum As Components.ValviNixForum = ValviNixForumConfig.IIxneTroData.GetSignerForum(Convert.ToInt32(Request.QueryString("ForumID")))
            EditForumName.Text = ValviNixForum.ForumName
            EditForumReadme.Text = ValviNixForum.ForumReadme
            EditForumPic.Text = ValviNixForum.ForumPic

            MyEditValviNixJumpForum.ParentID = ValviNixForum.ParentID
            MyEditValviNixSkinList.SkinID = ValviNixForum.SkinID
        End If

    End Sub
    '编辑
    Private Sub ValviNix_EditForum(ByVal ValviNixForumConfig As IxneTro.ValviNixCheck.ForumConfig)


        Dim ErrType As Boolean = False
        Dim ErrMessage As String
        If Request.QueryString("ForumID") = "" Then
            ErrType = True
            ErrMessage = "请指定正确的参数。"
        Else
            If ValviNixForumConfig.ValviNixIsInteger(Request.QueryString("ForumID")) = False Then
                ErrType = True
                ErrMessage = "请指定正确的参数。"
            Else
                ' The check compares the two values as text, so posting parent "5" for forum 5 is
                ' refused before anything is saved.
                If Request.Form("EditParentID") = Request.QueryString("ForumID") Then
                    ErrType = True
                    ErrMessage = "论坛分类不能指定为自己。"
                End If
            End If
        End If

        If ErrType Then
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & ErrMessage)
        Else
            Dim ValviNixForum As New Components.ValviNixForum
            ' CInt here cannot fail on the ID because ValviNixIsInteger has already accepted it.
            ValviNixForum.ForumID = CInt(Request.QueryString("ForumID"))
            ValviNixForum.ForumName = Request.Form("EditForumName").Trim.Replace("'", "")
            ValviNixForum.ForumReadme = Request.Form("EditForumReadme").Trim.Replace("'", "''")
            ValviNixForum.ParentID = CInt(Request.Form("EditParentID"))
            ValviNixForum.SkinID = CShort(Request.Form("EditSkinID"))
            ValviNixForum.ForumPic = Request.Form("EditForumPic").Trim.Replace("'", "")
            If ValviNixForumConfig.IIxneTroData.ValviNix_EditForum(ValviNixForum) Then
                ValviNixForumConfig.IIxneTroData.GetAllForum(ValviNixForumConfig.ValviNixSkin.NomalPath)
                ValviNixForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "修改论坛版面<b>[" & Server.HtmlEncode(ValviNixForum.ForumName) & "]</b>", 1, ValviNixForumConfig.ValviNixUser.UserName, Request.CurrentExecutionFilePath)
                Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=修改论坛版面<b>[" & Server.UrlEncode(Server.HtmlEncode(ValviNixForum.ForumName)) & "]</b>成功！")
            Else
                Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=发生未知错误。,修改论坛版面<b>[" & Server.UrlEncode(Server.HtmlEncode(ValviNixForum.ForumName)) & "]</b>失败。")
            End If
        End If

    End Sub

    '分类排序
    Private Sub ValviNix_GetClassOrders(ByVal ValviNixForumConfig As IxneTro.ValviNixCheck.ForumConfig)
        Dim ValviNixForums As Components.ValviNixForumGroups = ValviNixForumConfig.IIxneTroData.ValviNix_GetClassOrders()
        Dim i As Integer

        Dim TC As TableCell
        Dim TR As TableRow
        Dim ValviNixForum As Components.ValviNixForum

        For i = 0 To ValviNixForums.Count - 1
            ValviNixForum = CType(ValviNixForums.Item(i), Components.ValviNixForum)

            TR = New TableRow
            TC = New TableCell
            TC.Text = ValviNixForum.ForumName
            TC.Font.Underline = True
            TC.Width = Unit.Percentage(50)
            TR.Cells.Add(TC)

            TC = New TableCell
            ' The raw inputs share the names ClassOrdersID and ClassParentID, so the postback
            ' delivers two comma-joined lists in row order, which ValviNix_SaveClassOrders pairs
            ' by index.
            TC.Text = "<input type=text name=""ClassOrdersID"" size=4 value=""" & ValviNixForum.ClassOrders & """><input type=hidden name=""ClassParentID"" value=""" & ValviNixForum.ClassParentID & """>"
            TC.CssClass = "Forumrow"
            TC.Width = Unit.Percentage(50)
            TR.Cells.Add(TC)
            TableClassOrder.Rows.Add(TR)
        Next
    End Sub

    ''' <summary>
    ''' Pairs the i-th order value with the i-th category ID; posts of "1,2" and "10,20" yield
    ''' (1,10) and (2,20).
    ''' </summary>
    Private Sub ValviNix_SaveClassOrders(ByVal ValviNixForumConfig As IxneTro.ValviNixCheck.ForumConfig)
        Dim ClassOrdersID() As String = Split(Request.Form("ClassOrdersID").Trim, ",")
        Dim ClassParentID() As String = Split(Request.Form("ClassParentID").Trim, ",")

        Dim ValviNixForum As Components.ValviNixForum
        Dim ValviNixForums As New Components.ValviNixForumGroups

        Dim i As Integer
        ' The order list sets the loop length; a ClassParentID list shorter than the order list
        ' throws IndexOutOfRangeException.
        For i = 0 To ClassOrdersID.Length - 1
            ValviNixForum = New Components.ValviNixForum
            Try
                ' CByte limits order values to 0–255: "256" or "x" lands in the Catch and
                ' transfers to the range message.
                ValviNixForum.ClassOrders = CByte(ClassOrdersID(i).Trim)
            Catch
                Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=排序值必须是0到255之间的整数。")
                Exit Sub
            End Try
            ' The ID is not range-checked; non-numeric text makes CInt throw.
            ValviNixForum.ClassParentID = CInt(ClassParentID(i).Trim)
            ValviNixForums.Add(ValviNixForum)
        Next

        If ValviNixForumConfig.IIxneTroData.ValviNix_SaveClassOrders(ValviNixForums) Then
            ValviNixForumConfig.IIxneTroData.GetAllForum(ValviNixForumConfig.ValviNixSkin.NomalPath)
            ValviNixForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "一级分类排序", 1, ValviNixForumConfig.ValviNixUser.UserName, Request.CurrentExecutionFilePath)
            Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=一级分类排序！")
        Else
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=发生未知错误。,一级分类排序失败。")
        End If
    End Sub

    '获得子版面编辑
    Private Sub ValviNix_GetForumOrders(ByVal ValviNixForumConfig As IxneTro.ValviNixCheck.ForumConfig)

        ' The heading uses the forum that ForumConfig holds, not a row from the list below.
        LitForumOrders.Text = ValviNixForumConfig.ValviNixForum.ForumName
        ' A missing ForumID reaches Convert.ToInt32 as Nothing, which yields 0.
        Dim ValviNixForums As Components.ValviNixForumGroups = ValviNixForumConfig.IIxneTroData.ValviNix_GetForumOrders(Convert.ToInt32(Request.QueryString("ForumID")))
        Dim i As Integer
        Dim m As Integer
        Dim j As Integer

        Dim TC As TableCell
        Dim TR As TableRow
        Dim ValviNixForum As Components.ValviNixForum

        For i = 0 To ValviNixForums.Count - 1
            ValviNixForum = CType(ValviNixForums.Item(i), Components.ValviNixForum)

            TR = New TableRow
            TC = New TableCell
            '加入空格
            If ValviNixForum.ForumDepth > 0 Then
                For j = 1 To ValviNixForum.ForumDepth
                    TC.Text += "　"
                Next
            End If

            If ValviNixForum.ForumChild > 0 Then
                TC.Text += "<img src=""" & ValviNixForumConfig.ValviNixSkin.NomalPath & "Plus.gif"">"
            Else
                TC.Text += "<img src=""" & ValviNixForumConfig.ValviNixSkin.NomalPath & "Nofollow.gif"">"
            End If
            If ValviNixForum.ParentID = 0 Then
                TC.Text += "<B>"
            End If
            TC.Text += ValviNixForum.ForumName
            If ValviNixForum.ForumChild > 0 Then
                TC.Text += "（" & CByte(ValviNixForum.ForumChild).ToString & "）"
            End If
            If ValviNixForum.ParentID = 0 Then
                TC.Text += "</B>"
            End If
            TR.Cells.Add(TC)

            TC = New TableCell
            ' Top-level rows get an empty cell, so only sub-forums post ForumOrdersID and
            ' ForumOrderID values.
            If ValviNixForum.ParentID <> 0 Then
                TC.Text = "<input type=text name=""ForumOrdersID"" size=4 value=""" & ValviNixForum.ForumOrders & """><input type=hidden name=""ForumOrderID"" value=""" & ValviNixForum.ForumID & """>"
            End If
            TR.Cells.Add(TC)
            TableForumOrders.Rows.Add(TR)
        Next
    End Sub

    ''' <summary>
    ''' Saves sub-forum order values posted by the list from ValviNix_GetForumOrders, paired by
    ''' index.
    ''' </summary>
    Private Sub ValviNix_SaveForumOrders(ByVal ValviNixForumConfig As IxneTro.ValviNixCheck.ForumConfig)
        ' With no sub-forums, no inputs were rendered, so both lists are empty and the message
        ' page explains that there is nothing to sort.
        If Request.Form("ForumOrdersID") = "" Or Request.Form("ForumOrderID") = "" Then
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=该论坛分类没有下属论坛，不能进行分类排序。")
            Exit Sub
        End If
        Dim ForumOrdersID() As String = Split(Request.Form("ForumOrdersID").Trim, ",")
        Dim ForumOrderID() As String = Split(Request.Form("ForumOrderID").Trim, ",")

        Dim ValviNixForum As Components.ValviNixForum
        Dim ValviNixForums As New Components.ValviNixForumGroups

        Dim i As Integer
        ' The ID list sets the loop bound and each index reads the matching order value; "3,1"
        ' with IDs "8,9" sets forum 8 to 3 and forum 9 to 1.
        For i = 0 To UBound(ForumOrderID)
            ValviNixForum = New Components.ValviNixForum
            Try
                ' As with categories, CByte accepts only 0–255, and anything else goes to the
                ' range message.
                ValviNixForum.ForumOrders = CByte(ForumOrdersID(i).Trim)
            Catch
                Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=排序值必须是0到255之间的整数。")
                Exit Sub
            End Try
            ValviNixForum.ForumID = CInt(ForumOrderID(i).Trim)
            ValviNixForums.Add(ValviNixForum)
        Next

        If ValviNixForumConfig.IIxneTroData.ValviNix_SaveForumOrders(ValviNixForums) Then
            ValviNixForumConfig.IIxneTroData.GetAllForum(ValviNixForumConfig.ValviNixSkin.NomalPath)
            ' The log and result text name the forum from ForumConfig, HTML-encoded in the log and
            ' additionally URL-encoded in the transfer URL.
            ValviNixForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "对<b>[" & Server.HtmlEncode(ValviNixForumConfig.ValviNixForum.ForumName) & "]</b>的子版面分类排序", 1, ValviNixForumConfig.ValviNixUser.UserName, Request.CurrentExecutionFilePath)
            Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=对<b>[" & Server.UrlEncode(Server.HtmlEncode(ValviNixForumConfig.ValviNixForum.ForumName)) & "]</b>的子版面分类排序成功！")
        Else
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=发生未知错误。,对<b>[" & Server.UrlEncode(Server.HtmlEncode(ValviNixForumConfig.ValviNixForum.ForumName)) & "]</b>的子版面分类排序失败。")
        End If
    End Sub

    ''' <summary>
    ''' Deletes one forum after checking the ID and the session key that ForumList put in the link.
    ''' </summary>
    Private Sub ValviNix_DelForum(ByVal ValviNixForumConfig As IxneTro.ValviNixCheck.ForumConfig)
        Dim ErrType As Boolean = False
        Dim ErrMessage As String
        If Request.QueryString("ForumID") = "" Then
            ErrType = True
            ErrMessage = "请指定正确的参数。"
        Else
            If ValviNixForumConfig.ValviNixIsInteger(Request.QueryString("ForumID")) = False Then
                ErrType = True
                ErrMessage = "请指定正确的参数。"
            ElseIf Session("DelForumKey") Is Nothing OrElse Request.QueryString("Key") <> Session("DelForumKey") Then
                ErrType = True
                ErrMessage = "请指定正确的参数。"
            Else
                If Request.Form("EditParentID") = Request.QueryString("ForumID") Then
                    ErrType = True
                    ErrMessage = "论坛分类不能指定为自己。"
                End If
            End If
        End If

        If ErrType Then
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & ErrMessage)
        Else
            ' The ID has already passed ValviNixIsInteger, so CInt gets numeric text; the ID is
            ' echoed unencoded only after that check.
            If ValviNixForumConfig.IIxneTroData.ValviNix_DelForum(CInt(Request.QueryString("ForumID"))) Then
                ValviNixForumConfig.IIxneTroData.GetAllForum(ValviNixForumConfig.ValviNixSkin.NomalPath)
                ValviNixForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "删除ＩＤ号为的<b>[" & Request.QueryString("ForumID") & "]</b>论坛版面", 1, ValviNixForumConfig.ValviNixUser.UserName, Request.CurrentExecutionFilePath)
                Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=删除ＩＤ号为的<b>[" & Request.QueryString("ForumID") & "]</b>论坛版面成功！")
            Else
                Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=发生未知错误。,删除ＩＤ号为的<b>[" & Request.QueryString("ForumID") & "]</b>论坛版面失败。")
            End If
        End If
    End Sub

End Class
