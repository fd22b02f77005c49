''' <summary>
''' Admin page for forum menus: it lets through only masters who have rights on this page's path and
''' binds the menu class list. Then, by ActionType, it shows the add or modify form, deletes a menu,
''' or lists the menus of the chosen class.
''' </summary>
Public Class ValviNix_Menu
    Inherits System.Web.UI.Page

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: 以下占位符声明是 Web 窗体设计器所必需的。
    '不要删除或移动它。
    Private designerPlaceholderDeclaration As System.Object
    Protected WithEvents MyValviNixMenus As IxneTro.Controls.ValviNixMenus
    Protected WithEvents MyValviNixMenuList As IxneTro.Controls.ValviNixMenuList
    Protected WithEvents MyValviNixAddMenu As IxneTro.Controls.ValviNixAddMenu
    Protected WithEvents TableAds As System.Web.UI.HtmlControls.HtmlTable

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: 该方法调用是 Web 窗体设计器所必需的
        '不要使用代码编辑器修改它。
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置用户代码以初始化页面
        Response.Expires = -1
        Response.ExpiresAbsolute = Now()
        Response.CacheControl = "no-cache"

        MyValviNixMenuList.Visible = False
        MyValviNixAddMenu.Visible = False

        Dim MyValviNixForumConfig As New IxneTro.ValviNixCheck.ForumConfig("未知")
        ' Non-admins go to the message page with ErrType=1. Server.Transfer ends this request, so
        ' nothing below runs for them.
        If MyValviNixForumConfig.ValviNixUser.Master = False Or MyValviNixForumConfig.IIxneTroData.ValviNixChkMaster(Request.CurrentExecutionFilePath.ToString.Replace("'", "").Trim) = False Then
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrType=1")
        End If

        Dim Tmp_ClassOrders As Integer
        ' A missing or non-integer ClassOrders falls back to 0. For example, "abc" gives 0 and "3"
        ' gives 3.
        If Request.QueryString("ClassOrders") = "" Then
            Tmp_ClassOrders = 0
        Else
            If Not MyValviNixForumConfig.ValviNixIsInteger(Request.QueryString("ClassOrders")) Then
                Tmp_ClassOrders = 0
            Else
                Tmp_ClassOrders = CInt(Request.QueryString("ClassOrders"))
            End If
        End If

        MyValviNixMenus.DataSource = MyValviNixForumConfig.IIxneTroData.ValviNixMenuClassList()
        ' The class list is bound for every action, with the chosen class as the selected value.
        MyValviNixMenus.SelectValue = Tmp_ClassOrders

        Dim ActionType As String

        ActionType = Request.QueryString("ActionType")
        If ActionType = "Add" Then
            MyValviNixAddMenu.Visible = True
            MyValviNixAddMenu.ForumConfig = MyValviNixForumConfig
        ElseIf ActionType = "MenuModify" Then
            MyValviNixAddMenu.Visible = True
            ' Modify reuses the add control, switched by IsModify.
            MyValviNixAddMenu.IsModify = True
            MyValviNixAddMenu.ForumConfig = MyValviNixForumConfig
        ElseIf ActionType = "Del" Then
            Del(MyValviNixForumConfig)
        Else
            ' Any other or missing ActionType lists the menus of class Tmp_ClassOrders.
            MyValviNixMenuList.Visible = True
            MyValviNixMenuList.ForumConfig = MyValviNixForumConfig
            MyValviNixMenuList.DataSource = MyValviNixForumConfig.IIxneTroData.ValviNixMenuList(Tmp_ClassOrders)
        End If

        MyValviNixForumConfig = Nothing
    End Sub

    ''' <summary>
    ''' Validates MenuID, deletes that menu and logs the deletion on success. It always ends by
    ''' transferring to the message page with a success or error type.
    ''' </summary>
    Private Sub Del(ByVal ValviNixForumConfig As IxneTro.ValviNixCheck.ForumConfig)
        Dim ValviNixHasErr As Boolean = False

        If Request.QueryString("MenuID") = "" Then
            ValviNixHasErr = True
        ElseIf Not ValviNixForumConfig.ValviNixIsInteger(Request.QueryString("MenuID")) Then
            ValviNixHasErr = True
        End If

        If ValviNixHasErr Then
            Web.HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=请指定正确的参数。")
            Exit Sub
        End If

        ' CInt is reached only after ValviNixIsInteger has accepted MenuID.
        If ValviNixForumConfig.IIxneTroData.ValviNixDelMenu(CInt(Request.QueryString("MenuID"))) Then
            ' The log entry is written only when the delete succeeded, before the transfer.
            ValviNixForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "删除论坛菜单<b>" & Request.QueryString("MenuID") & "</b>", 1, ValviNixForumConfig.ValviNixUser.UserName, Web.HttpContext.Current.Request.CurrentExecutionFilePath)
            Web.HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=删除论坛菜单<b>" & Request.QueryString("MenuID") & "</b>成功！")
        Else
            ' ValviNix_Message splits ErrMessages on commas, so this text shows as two separate
            ' messages.
            Web.HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=发生未知错误。,删除论坛菜单<b>" & Request.QueryString("MenuID") & "</b>失败。")
        End If
        Exit Sub
    End Sub

End Class
