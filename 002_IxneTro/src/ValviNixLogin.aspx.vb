' Prepares the login page. Page_Load builds one ForumConfig labelled for user login and shares it
' with the navigation, login, header, top and footer controls. The login control gets its skin
' template path and its configuration here, and this method handles no submitted credentials
' itself. The navigation gets a title and a URL that both point back to this page, and the footer
' then receives the elapsed time and the SQL query text from the data layer.
Imports IxneTro.Controls
Imports IxneTro.ValviNixCheck
Imports IxneTro.Services
Public Class ValviNixLogin
    Inherits System.Web.UI.Page

#Region " Web 窗体设计器生成的代码 "
    Protected WithEvents MyValviNixHeader As ValviNixHeader
    Protected WithEvents MyValviNixLogin As Controls.ValviNixLogin
    Protected WithEvents MyValviNixFooter As ValviNixFooter
    Protected WithEvents MyValviNixTop As ValviNixTop
    Protected WithEvents MyValviNixMessage As ValviNixMessage
    Protected WithEvents MyValviNixForumNav As ValviNixForumNav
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
        Dim TimeCheck1 As Date
        ' Unlike the Timer-based pages, the start time here is a Date from Now(), and the elapsed
        ' time is later taken with Subtract and TotalMilliseconds.
        TimeCheck1 = Now() '检测时间，开始进行数据库操作
        '-----------------------------------Start-------------------------------------
        MyValviNixMessage.Visible = False                              '不执行 讯息控件
        '定义控件并传入我们需要的变量。
        Dim MyValviNixConfiguration As ForumConfig = New ForumConfig("用户登陆")
        '-----------------------------------End----------------------------------------
        '-----------------------------------Start--------------------------------------
        '论坛的各种基本控制部分的控件
        MyValviNixForumNav.ForumConfig = MyValviNixConfiguration
        MyValviNixForumNav.WebSiteName = MyValviNixConfiguration.CIxneTro.Default_Info(0)    '论坛Nav部分
        ' Along with PageType 2, the nav gets a title and a URL that both name this login page.
        MyValviNixForumNav.PageType = 2
        MyValviNixForumNav.GetTitle = "用户登陆"   '获取标题
        MyValviNixForumNav.GetUrl = "ValviNixLogin.aspx" '获取标题URL
        MyValviNixForumNav.Stats = "填写登陆资料"   '论坛Nav部分结尾
        MyValviNixForumNav.NavPic = MyValviNixConfiguration.ValviNixSkin.NomalPath & "ValviNixNav.Gif" '论坛Nav部分图标
        '-----------------------------------End----------------------------------------
        '-----------------------------------Start--------------------------------------
        MyValviNixLogin.Template = MyValviNixConfiguration.ValviNixSkin.Template & "ValviNixLogin.ascx"
        '设置Login控件的模板
        MyValviNixLogin.ForumConfig = MyValviNixConfiguration
        '-----------------------------------End----------------------------------------
        '-----------------------------------Start--------------------------------------
        'Error Message部分
        MyValviNixMessage.ErrTemplate = MyValviNixConfiguration.ValviNixSkin.Template & "ValviNixError.ascx"    '获取讯息窗体模板文件URL
        ' The error and success templates sit beside the login template in the skin's Template
        ' folder, and the message control stays hidden in this method.
        MyValviNixMessage.SucTemplate = MyValviNixConfiguration.ValviNixSkin.Template & "ValviNixSuccess.ascx"  '获取讯息窗体模板文件URL
        MyValviNixMessage.ErrControls = "ValviNixError"      '讯息标记
        MyValviNixMessage.SucControls = "ValviNixSuccess"    '讯息标记
        '-----------------------------------Start--------------------------------------
        'Comment:Header、Top、Footer加载部分
        MyValviNixHeader.ForumConfig = MyValviNixConfiguration
        MyValviNixHeader.State = "论坛登陆"
        MyValviNixTop.ForumConfig = MyValviNixConfiguration
        MyValviNixFooter.Visible = True
        MyValviNixFooter.CopyRight = MyValviNixConfiguration.CIxneTro.Default_Copyright                 '版权页
        ' Default_Setting entry 16 equal to 1 turns on the footer's time display. The elapsed time
        ' stored next is Now() minus the start in milliseconds, so a 0.0125 s span gives 12.5.
        If CInt(MyValviNixConfiguration.CIxneTro.Default_Setting(16)) = 1 Then MyValviNixFooter.ShowTime = True '执行时间是否激活
        '-----------------------------------Start--------------------------------------
        MyValviNixFooter.TotalTime = CSng(Now().Subtract(TimeCheck1).TotalMilliseconds)  '执行时间，不带单位 本地调试用勿删
        ' SQLQuery is taken from the shared data object last, after the elapsed time has been
        ' stored.
        MyValviNixFooter.SQLQuery = MyValviNixConfiguration.IIxneTroData.SQLQuery
    End Sub
End Class
