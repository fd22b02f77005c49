' Builds the page that lists a signed-in user's friends in one group, split into pages. Page_Load
' creates one ForumConfig and passes it to the navigation, header, top, friends and split-page
' controls, so they all read the same user, skin and settings. A visitor whose UserID is 0 sees
' only a message control. Otherwise the Page and FGroupID query values pick the page and the
' group, the list is fetched for that group and the user name, and its count drives the split-page
' control. The footer then gets the elapsed time and the SQL query text from the data layer.
Imports IxneTro.Controls
Imports IxneTro.ValviNixCheck
Imports IxneTro.Services
Imports IxneTro.Components
Public Class ValviNixFriendList
    Inherits System.Web.UI.Page

#Region " Web 窗体设计器生成的代码 "
    Protected WithEvents MyValviNixHeader As Controls.ValviNixHeader
    Protected WithEvents MyValviNixTop As ValviNixTop
    Protected WithEvents MyValviNixForumNav As Controls.ValviNixForumNav
    Protected WithEvents MyValviNixFriends As Controls.ValviNixFriends
    Protected WithEvents MyValviNixSplitPage As ValviNixSplitPage
    Protected WithEvents MyValviNixMessage As Controls.ValviNixMessage
    Protected WithEvents MyValviNixFooter As ValviNixFooter
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    '注意: 以下占位符声明是 Web 窗体设计器所必需的。
    '不要删除或移动它。
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '-----------------------------------Start--------------------------------------
        '检测时间，开始进行数据库操作
        Dim TimeCheck1 As Double
        Dim TimeCheck2 As Double
        ' Timer() gives seconds since midnight as a Double, and this start value is subtracted
        ' from a second reading near the end of Page_Load.
        TimeCheck1 = Timer()
        '-----------------------------------End----------------------------------------
        '-----------------------------------Start--------------------------------------
        MyValviNixFriends.Visible = False                                                  '不执行 My:Friends
        ' All three content controls start hidden, so the branch below switches on either the
        ' message control or the friends list with its pager, never both.
        MyValviNixSplitPage.Visible = False
        MyValviNixMessage.Visible = False                                                  '不执行 讯息控件
        '定义控件并传入我们需要的变量。
        Dim MyValviNixConfiguration As ForumConfig = New ForumConfig("论坛好友分组")
        '-----------------------------------End----------------------------------------
        '-----------------------------------Start--------------------------------------
        '论坛的各种基本控制部分的控件
        MyValviNixForumNav.WebSiteName = MyValviNixConfiguration.CIxneTro.Default_Info(0)    '论坛Nav部分
        MyValviNixForumNav.ForumConfig = MyValviNixConfiguration                                 '控制实例
        MyValviNixForumNav.NavPic = MyValviNixConfiguration.ValviNixSkin.NomalPath & "ValviNixNav.Gif" '论坛Nav部分图标
        MyValviNixForumNav.Stats = "论坛好友分组"   '论坛Nav部分结尾
        '-----------------------------------End----------------------------------------
        '-----------------------------------Start--------------------------------------
        'Error Message部分
        MyValviNixMessage.ErrTemplate = MyValviNixConfiguration.ValviNixSkin.Template & "ValviNixError.ascx"    '获取讯息窗体模板文件URL
        MyValviNixMessage.SucTemplate = MyValviNixConfiguration.ValviNixSkin.Template & "ValviNixSuccess.ascx"  '获取讯息窗体模板文件URL
        MyValviNixMessage.ErrControls = "ValviNixError"           '讯息标记
        MyValviNixMessage.SucControls = "ValviNixSuccess"         '讯息标记
        '-----------------------------------End----------------------------------------
        'Start----------------------------------------------------
        'Comment:判断打开/关闭 Friends控件。
        Dim MyValviNixMessages As ValviNixMessages
        Dim MyValviNixMessageItem As New Components.ValviNixMessage
        ' A UserID of 0 is treated as a guest: one message item is wrapped in a ValviNixMessages
        ' collection and bound to the message control, while the friends and pager controls stay
        ' hidden.
        If MyValviNixConfiguration.ValviNixUser.UserID = 0 Then                               'UserID为0，用户尚未登陆
            MyValviNixMessageItem.Message = "你无权查看此页，请登陆或者联系管理员。"       '用户友好提示
            MyValviNixMessages = New ValviNixMessages                                         '定义 Messages 实例
            MyValviNixMessages.Add(MyValviNixMessageItem)                                     '添加到 Messages 集合中
            MyValviNixMessage.Visible = True                                               '激活控件
            MyValviNixMessage.DataSource = MyValviNixMessages                                 '绑定数据
        Else
            MyValviNixFriends.Visible = True                                               '激活控件
            MyValviNixSplitPage.Visible = True
            Dim MyValviNixCurrentPage As Integer
            ' Page falls back to 1 when it is missing or when ValviNixIsInteger rejects it, so
            ' ?Page=abc gives page 1 and ?Page=3 gives page 3.
            If Request.QueryString("Page") = "" Then
                MyValviNixCurrentPage = 1
            ElseIf (MyValviNixConfiguration.ValviNixIsInteger(Request.QueryString("Page")) = False) Then
                MyValviNixCurrentPage = 1
            Else
                Dim MyValviNixTempReq As String = Request.QueryString("Page")
                MyValviNixCurrentPage = CInt(MyValviNixTempReq)
            End If
            '获取小组信息
            Dim MyValviNixFGroupID As Byte = 1    '获取FGroupID，没有的话，默认为1
            ' FGroupID uses the same fallback to group 1, but it is held in a Byte, so CByte needs
            ' the text to lie within 0 to 255.
            If Request.QueryString("FGroupID") = "" Then
                MyValviNixFGroupID = 1
            Else
                If (MyValviNixConfiguration.ValviNixIsInteger(Request.QueryString("FGroupID")) = False) Then
                    MyValviNixFGroupID = 1
                Else
                    Dim MyValviNixTempReq As String = Request.QueryString("FGroupID")
                    MyValviNixFGroupID = CByte(MyValviNixTempReq)
                End If
            End If
            '进行常规配置
            MyValviNixFriends.ForumConfig = MyValviNixConfiguration
            ' The whole friend list for this group and the current user name is fetched and bound
            ' in one call, and the split-page control gets its Count as TotalRec.
            Dim MyValviNixFriendsList As Components.ValviNixFriends = MyValviNixConfiguration.IIxneTroData.ValviNixFriendList(MyValviNixFGroupID, MyValviNixConfiguration.ValviNixUser.UserName)
            MyValviNixFriends.DataSource = MyValviNixFriendsList
            ' Default_Setting entry 32 is converted with CInt and used as the number of rows per
            ' page.
            MyValviNixSplitPage.EveryPage = CInt(MyValviNixConfiguration.CIxneTro.Default_Setting(32))
            MyValviNixSplitPage.CurrentPage = MyValviNixCurrentPage
            MyValviNixSplitPage.TotalRec = MyValviNixFriendsList.Count
            ' The pager's base URL carries the chosen group ID, so group 2 gives
            ' ValviNixFriendList.aspx?FGroupID=2.
            MyValviNixSplitPage.FileUrl = "ValviNixFriendList.aspx?FGroupID=" & MyValviNixFGroupID
        End If
        '-----------------------------------Start--------------------------------------
        'Comment:Header、Top、Footer加载部分
        MyValviNixHeader.ForumConfig = MyValviNixConfiguration
        MyValviNixHeader.State = "好友列表"
        MyValviNixTop.ForumConfig = MyValviNixConfiguration
        MyValviNixFooter.Visible = True
        MyValviNixFooter.CopyRight = MyValviNixConfiguration.CIxneTro.Default_Copyright                 '版权页
        ' The footer shows the elapsed time only when Default_Setting entry 16 converts to exactly
        ' 1, but TotalTime is still filled below either way.
        If CInt(MyValviNixConfiguration.CIxneTro.Default_Setting(16)) = 1 Then MyValviNixFooter.ShowTime = True '执行时间是否激活
        '-----------------------------------Start--------------------------------------
        '检测时间
        TimeCheck2 = Timer()
        ' Elapsed seconds become milliseconds rounded to five decimals: readings of 100.25 and
        ' 100.2625 differ by 0.0125 s, so TotalTime is 12.5.
        MyValviNixFooter.TotalTime = CSng(FormatNumber((TimeCheck2 - TimeCheck1) * 1000, 5))
        ' SQLQuery is read from the shared data object after this method has fetched the friend
        ' list.
        MyValviNixFooter.SQLQuery = MyValviNixConfiguration.IIxneTroData.SQLQuery
        '-----------------------------------End----------------------------------------
        MyValviNixConfiguration = Nothing
    End Sub

End Class
