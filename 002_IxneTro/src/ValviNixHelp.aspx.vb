' Renders the forum help page shell. Page_Load builds one ForumConfig labelled for viewing help
' and passes it to the navigation, header, top and footer controls. It also sets skin-based
' template paths on the message control, then gives the footer the elapsed time and the data
' layer's SQL query text. The message control is hidden at the start, and nothing in this method
' makes it visible again.
Imports IxneTro.Controls
Imports IxneTro.ValviNixCheck
Imports IxneTro.Services
Public Class ValviNixHelp
    Inherits System.Web.UI.Page

#Region " Web 窗体设计器生成的代码 "
    Protected WithEvents MyValviNixHeader As ValviNixHeader
    Protected WithEvents MyValviNixTop As ValviNixTop
    Protected WithEvents MyValviNixMessage As ValviNixMessage
    Protected WithEvents MyValviNixFooter As ValviNixFooter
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
        '-----------------------------------Start--------------------------------------
        '检测时间，开始进行数据库操作
        Dim TimeCheck1 As Double
        Dim TimeCheck2 As Double
        ' Timer() returns seconds since midnight, and a second reading just before the footer is
        ' filled turns the difference into the load time.
        TimeCheck1 = Timer()
        '-----------------------------------End----------------------------------------
        '-----------------------------------Start--------------------------------------
        MyValviNixMessage.Visible = False                                                  '不执行 讯息控件
        '定义控件并传入我们需要的变量。
        Dim MyValviNixConfiguration As ForumConfig = New ForumConfig("查看论坛帮助")
        '-----------------------------------End----------------------------------------
        '-----------------------------------Start--------------------------------------
        '论坛的各种基本控制部分的控件
        MyValviNixForumNav.WebSiteName = MyValviNixConfiguration.CIxneTro.Default_Info(0)    '论坛Nav部分
        MyValviNixForumNav.ForumConfig = MyValviNixConfiguration                                 '控制实例
        ' The nav icon path is the skin's NomalPath with ValviNixNav.Gif appended, so a change of
        ' skin changes the folder the icon comes from.
        MyValviNixForumNav.NavPic = MyValviNixConfiguration.ValviNixSkin.NomalPath & "ValviNixNav.Gif" '论坛Nav部分图标
        MyValviNixForumNav.Stats = "查看论坛帮助"                      '论坛Nav部分结尾
        '-----------------------------------End----------------------------------------
        '-----------------------------------Start--------------------------------------
        'Error Message部分
        MyValviNixMessage.ErrTemplate = MyValviNixConfiguration.ValviNixSkin.Template & "ValviNixError.ascx"    '获取讯息窗体模板文件URL
        MyValviNixMessage.SucTemplate = MyValviNixConfiguration.ValviNixSkin.Template & "ValviNixSuccess.ascx"  '获取讯息窗体模板文件URL
        MyValviNixMessage.ErrControls = "ValviNixError"           '讯息标记
        MyValviNixMessage.SucControls = "ValviNixSuccess"         '讯息标记
        '-----------------------------------End----------------------------------------
        '-----------------------------------Start--------------------------------------
        'Comment:Header、Top、Footer加载部分
        MyValviNixHeader.ForumConfig = MyValviNixConfiguration
        MyValviNixHeader.State = "查看论坛帮助"
        MyValviNixTop.ForumConfig = MyValviNixConfiguration
        MyValviNixFooter.Visible = True
        MyValviNixFooter.CopyRight = MyValviNixConfiguration.CIxneTro.Default_Copyright                 '版权页
        ' The footer shows its time only when Default_Setting entry 16 converts to 1.
        If CInt(MyValviNixConfiguration.CIxneTro.Default_Setting(16)) = 1 Then MyValviNixFooter.ShowTime = True '执行时间是否激活
        '-----------------------------------End----------------------------------------
        '-----------------------------------Start--------------------------------------
        '检测时间
        TimeCheck2 = Timer()
        ' For example, a start of 50.1 and an end of 50.1034 differ by 0.0034 seconds, which times
        ' 1000 and rounded to five decimals is 3.4.
        MyValviNixFooter.TotalTime = CSng(FormatNumber((TimeCheck2 - TimeCheck1) * 1000, 5))  '执行时间，不带单位 本地调试用勿删
        ' SQLQuery comes from the data object on the same ForumConfig and is read after all the
        ' setup above.
        MyValviNixFooter.SQLQuery = MyValviNixConfiguration.IIxneTroData.SQLQuery
        '-----------------------------------End----------------------------------------
    End Sub

End Class
