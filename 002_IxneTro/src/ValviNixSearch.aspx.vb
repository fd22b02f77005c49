Imports System
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls.DataGrid

''' <summary>
''' Forum search page: depending on login state and request data, it shows an error list, the blank
''' search form, or a page of search results with a pager, and always fills the shared header, top
''' bar and footer.
''' </summary>
Public Class ValviNixSearch
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' These controls are declared in the page markup; Page_Load sets their configuration and
    ''' decides which ones stay visible for this request.
    ''' </summary>
    Protected WithEvents MyValviNixHeader As IxneTro.Controls.ValviNixHeader
    Protected WithEvents MyValviNixTop As IxneTro.Controls.ValviNixTop
    Protected WithEvents MyValviNixForumNav As Controls.ValviNixForumNav
    Protected WithEvents MyValviNixFooter As Controls.ValviNixFooter
    Protected WithEvents MyValviNixMessage As IxneTro.Controls.ValviNixMessage
    Protected WithEvents MyValviNixSearch As IxneTro.Controls.ValviNixSearch
    Protected WithEvents MyValviNixQueryResult As IxneTro.Controls.ValviNixQueryResult
    Protected WithEvents MyValviNixSplitPage As IxneTro.Controls.ValviNixSplitPage

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: 该方法调用是 Web 窗体设计器所必需的
        '不要使用代码编辑器修改它。
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Builds one ForumConfig per request and hands it to every control. Input comes from the
    ''' posted form on postback and from the query string otherwise. The query string path is also
    ''' what the pager links use.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim tTimer, PageLoadTimer As Double
        Dim tPage As Integer
        tTimer = Timer()
        '控件隐藏！
        MyValviNixSearch.Visible = False
        MyValviNixMessage.Visible = False
        MyValviNixQueryResult.Visible = False
        MyValviNixSplitPage.Visible = False

        '配置信息载入区
        Dim ForumConfig As New ValviNixCheck.ForumConfig("论坛搜索")
        '后台事务处理
        MyValviNixForumNav.WebSiteName = ForumConfig.CIxneTro.Default_Info(0)
        MyValviNixForumNav.ForumConfig = ForumConfig
        MyValviNixForumNav.NavPic = ForumConfig.ValviNixSkin.NomalPath + "ValviNixNav.Gif"
        MyValviNixForumNav.PageType = 2
        MyValviNixForumNav.GetTitle = "论坛搜索"
        MyValviNixForumNav.GetUrl = "ValviNixSearch.aspx"
        MyValviNixForumNav.Stats = "论坛搜索"
        MyValviNixMessage.ErrTemplate = ForumConfig.ValviNixSkin.Template + "ValviNixError.ascx"
        MyValviNixMessage.SucTemplate = ForumConfig.ValviNixSkin.Template + "ValviNixSuccess.ascx"
        MyValviNixMessage.ErrControls = "ValviNixError"
        MyValviNixMessage.SucControls = "ValviNixSuccess"
        Dim Msg As Components.ValviNixMessage
        Dim ErrMsg As New Components.ValviNixMessages
        ' A UserID of 0 is treated as not logged in, so only the permission error is shown and
        ' none of the search parameters are read.
        If ForumConfig.ValviNixUser.UserID = 0 Then
            Msg = New Components.ValviNixMessage
            Msg.Message = "你无权查看此页，请登陆或者联系管理员。"
            ErrMsg.Add(Msg)
            MyValviNixMessage.Visible = True
            MyValviNixMessage.DataSource = ErrMsg
        Else
            '程序来源验证
            Dim HasErr As Boolean = False
            Dim ChkSearchMethod As Boolean = False
            Dim ForumID As Integer
            Dim keyword As String
            Dim ValviNixLists As String
            Dim pSearch, nSearch As Byte
            Dim SearchDate As Integer
            Dim sType As Byte
            Dim s As Byte
            ' On postback a search runs only when both the keyword and the table list pass their
            ' checks. The numeric fields are converted directly, with no integer test.
            If Page.IsPostBack Then '如果是返回表单，那么验证表单开始'
                '获取变量N，也就是表单中某一项是否正确的值

                sType = CType(Request.Form("sType"), Byte)
                pSearch = CType(Request.Form("pSearch"), Byte)
                nSearch = CType(Request.Form("nSearch"), Byte)
                SearchDate = CType(Request.Form("SearchDate"), Integer)
                ForumID = CType(Request.Form("ForumID"), Integer)
                '表单检查

                If Request.Form("keyword").Trim = "" Then
                    HasErr = True
                    Msg = New Components.ValviNixMessage
                    Msg.Message = "请输入你要查找你关键字。"
                    ErrMsg.Add(Msg)
                Else
                    ' The trimmed keyword must be 4 to 20 characters long. For example, "abc" (3)
                    ' is rejected and "abcd" (4) is accepted.
                    If Request.Form("keyword").Trim.ToCharArray.Length < 4 Or Request.Form("keyword").Trim.ToCharArray.Length > 20 Then
                        HasErr = True
                        Msg = New Components.ValviNixMessage
                        Msg.Message = "关键字的长度必须大于<b>4</b>，小于<b>20</b>。"
                        ErrMsg.Add(Msg)
                    Else
                        ' Each single quote is doubled, so O'Neil becomes O''Neil. The pager URL
                        ' built below turns it back into a single quote before encoding, so
                        ' following that link doubles it only once here.
                        keyword = Request.Form("keyword").Trim.Replace("'", "''")
                    End If
                End If
                ' The table choice comes only from the posted form. The GET path below ignores any
                ' such value and uses the configured default table.
                If Request.Form("ValviNixLists").Trim = "" Then '检查表名是否为空
                    HasErr = True
                    Msg = New Components.ValviNixMessage
                    Msg.Message = "请选择所要查询的数据表。"
                    ErrMsg.Add(Msg)
                Else
                    ValviNixLists = Request.Form("ValviNixLists")
                End If

                If Not HasErr Then
                    ChkSearchMethod = True
                End If
            Else
                '来源检查！通过GET方式获取数据

                If Request.QueryString("sType") <> "" Then
                    If ForumConfig.ValviNixIsInteger(Request.QueryString("sType")) Then
                        sType = CType(Request.QueryString("sType"), Byte)
                        If sType < 0 Or sType > 6 Then
                            HasErr = True
                            Msg = New Components.ValviNixMessage
                            Msg.Message = "必须输入查询关键字，查询内容通常忽略+/等符号及一些常见虚词，比如or,and,the,中文""的、你、我""等等。"
                            ErrMsg.Add(Msg)
                        Else
                            ChkSearchMethod = True
                        End If
                    End If
                    ' Each optional query value below is applied only when it is present and
                    ' passes ValviNixIsInteger. Otherwise its variable keeps the type's default of
                    ' 0 (or Nothing for the keyword).
                    ValviNixLists = ForumConfig.CIxneTro.DefaultTable
                    If Request.QueryString("s") <> "" Then
                        If ForumConfig.ValviNixIsInteger(Request.QueryString("s")) Then
                            s = CType(Request.QueryString("s"), Byte)
                        End If
                    End If
                    If Request.QueryString("nSearch") <> "" Then
                        If ForumConfig.ValviNixIsInteger(Request.QueryString("nSearch")) Then
                            nSearch = CType(Request.QueryString("nSearch"), Integer)
                        End If
                    End If
                    If Request.QueryString("pSearch") <> "" Then
                        If ForumConfig.ValviNixIsInteger(Request.QueryString("pSearch")) Then
                            pSearch = CType(Request.QueryString("pSearch"), Integer)
                        End If
                    End If
                    If Request.QueryString("ForumID") <> "" Then
                        If ForumConfig.ValviNixIsInteger(Request.QueryString("ForumID")) Then
                            ForumID = CType(Request.QueryString("ForumID"), Integer)
                        End If
                    End If
                    If Request.QueryString("SearchDate") <> "" Then
                        If ForumConfig.ValviNixIsInteger(Request.QueryString("SearchDate")) Then
                            SearchDate = CType(Request.QueryString("SearchDate"), Integer)
                        End If
                    End If
                    If Request.QueryString("KeyWord") <> "" Then
                        keyword = Request.QueryString("KeyWord").Replace("'", "''")
                    End If
                End If
                '无搜索方式的话只显示搜索页面
                '有搜索方式的话那么程序转入搜索处理

            End If

            ' Validation errors take precedence: when any were collected, neither the form nor the
            ' results are shown.
            If HasErr Then
                MyValviNixMessage.Visible = True
                MyValviNixMessage.DataSource = ErrMsg
            Else
                If Not ChkSearchMethod Then
                    MyValviNixSearch.Visible = True
                    MyValviNixSearch.ForumConfig = ForumConfig
                Else
                    '初始化翻页数
                    If Request.QueryString("Page") = "" Then
                        tPage = 1
                    Else
                        If Not ForumConfig.ValviNixIsInteger(Request.QueryString("Page")) Then
                            tPage = 1
                        Else
                            tPage = Request.QueryString("Page")
                        End If
                    End If
                    Dim SearchOptions As New Components.ValviNixSearch
                    SearchOptions.sType = sType
                    SearchOptions.nSearch = nSearch
                    SearchOptions.pSearch = pSearch
                    SearchOptions.CurrentPage = tPage
                    SearchOptions.PageSize = ForumConfig.CIxneTro.Default_Setting(32)
                    ' The result cap is the page size times another setting. For example, a page
                    ' size of 20 with a setting of 10 allows at most 200 listed topics.
                    SearchOptions.MaxList = SearchOptions.PageSize * CInt(ForumConfig.CIxneTro.Default_Setting(47))
                    SearchOptions.HotTopicView = ForumConfig.CIxneTro.Default_Setting(33)
                    SearchOptions.HotTopicDay = ForumConfig.CIxneTro.Default_Setting(48)
                    SearchOptions.UserName = ForumConfig.ValviNixUser.UserName
                    SearchOptions.ValviNixLists = ValviNixLists
                    SearchOptions.s = s
                    SearchOptions.KeyWord = keyword
                    ' Each filter fragment ends in " And" so it can be placed in front of further
                    ' conditions. ForumID 5 gives " ForumID=5 And". A value of 0 adds no forum
                    ' filter.
                    If ForumID > 0 Then
                        SearchOptions.SearchForum = " ForumID=" + ForumID.ToString + " And"
                    End If
                    ' SearchDate 7 gives " Datediff('d',PublicTime,Now())<7 And", which keeps
                    ' items whose PublicTime is fewer than 7 days before now. A value of 0 adds no
                    ' date filter.
                    If SearchDate > 0 Then
                        SearchOptions.SearchDate = " Datediff('d',PublicTime,Now())<" + SearchDate.ToString + " And"
                    End If
                    ' The topic group returned here feeds both the result list and the pager. Its
                    ' TopicCount becomes the pager's total record count.
                    Dim Topics As Components.ValviNixTopicGroups = ForumConfig.IIxneTroData.ValviNixSearchList(SearchOptions)
                    MyValviNixQueryResult.Visible = True
                    MyValviNixQueryResult.ForumConfig = ForumConfig
                    MyValviNixQueryResult.DataSource = Topics
                    MyValviNixSplitPage.Visible = True
                    MyValviNixSplitPage.TotalRec = Topics.TopicCount
                    MyValviNixSplitPage.CurrentPage = tPage
                    ' The pager URL repeats every search parameter through the GET path, so paging
                    ' re-runs the same search with a different Page value.
                    MyValviNixSplitPage.FileUrl = "ValviNixSearch.aspx?sType=" & SearchOptions.sType & "&nSearch=" & SearchOptions.nSearch & "&pSearch=" & SearchOptions.pSearch & "&KeyWord=" & Server.UrlEncode(Replace(SearchOptions.KeyWord, "''", "'")) & "&SearchDate=" & SearchDate & "&ForumID=" & ForumID & "&s=" & SearchOptions.s & ""
                    Topics = Nothing
                End If
            End If
            '出错处理结束

        End If

        ' This section runs for every outcome above, so the header, top bar and footer are always
        ' populated.
        Msg = Nothing
        ErrMsg = Nothing
        MyValviNixHeader.ForumConfig = ForumConfig
        MyValviNixHeader.State = "论坛搜索"
        MyValviNixTop.ForumConfig = ForumConfig
        MyValviNixFooter.Visible = True
        MyValviNixFooter.CopyRight = ForumConfig.CIxneTro.Default_Copyright
        ' Showing the render time is switched on only when this setting equals 1.
        If CInt(ForumConfig.CIxneTro.Default_Setting(16)) = 1 Then
            MyValviNixFooter.ShowTime = True
        End If
        ' Timer returns seconds since midnight as a Double. A start of 100.25 and an end of
        ' 100.2625 give 0.0125 s, which is shown as 12.50000 milliseconds.
        PageLoadTimer = Timer
        MyValviNixFooter.TotalTime = FormatNumber((PageLoadTimer - tTimer) * 1000, 5)
        ' The footer shows the SQLQuery value taken from the data layer after the search call
        ' above.
        MyValviNixFooter.SQLQuery = ForumConfig.IIxneTroData.SQLQuery
        ForumConfig = Nothing

    End Sub

    Private Function ChkKeyWord(ByVal KeyWord As String) As String
        Dim KeyWordArray() As String = Split("91,92,304,305,430,431,437,438,12460,12461,12462,12463,12464,12465,12466,12467,12468,12469,12470,12471,12472,12473,12474,12475,12476,12477,12478,12479,12480,12481,12482,12483,12485,12486,12487,12488,12489,12490,12496,12497,12498,12499,12500,12501,12502,12503,12504,12505,12506,12507,12508,12509,12510,12532,12533,65339,65340", ",")
        Dim i As Integer
        For i = 1 To UBound(KeyWordArray)
            If InStr(KeyWord, ChrW(CInt(KeyWordArray(i)))) > 0 Then
                Exit For
            End If
        Next
        ' The keyword is cut to its first 100 characters. Each Replace after this turns one
        ' punctuation mark into an ordinary space; the full-width space on the sixth line is
        ' included.
        KeyWord = Left(KeyWord, 100)
        KeyWord = Replace(KeyWord, "!", " ")
        KeyWord = Replace(KeyWord, "]", " ")
        KeyWord = Replace(KeyWord, "[", " ")
        KeyWord = Replace(KeyWord, ")", " ")
        KeyWord = Replace(KeyWord, "(", " ")
        KeyWord = Replace(KeyWord, "　", " ")
        KeyWord = Replace(KeyWord, "-", " ")
        KeyWord = Replace(KeyWord, "/", " ")
        KeyWord = Replace(KeyWord, "+", " ")
        KeyWord = Replace(KeyWord, "=", " ")
        KeyWord = Replace(KeyWord, ",", " ")
        KeyWord = Replace(KeyWord, "'", " ")
        For i = 0 To UBound(KeyWordArray)

            If KeyWord = KeyWordArray(i) Then
                Exit For
            End If
        Next

    End Function
End Class
