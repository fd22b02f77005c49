Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports System.Text
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports System.ComponentModel.Design

Namespace Controls
''' <summary>
''' Admin control that lists IP entries through a template Repeater and lifts the block on the IP
''' posted back in the "ID" form field. The outcome is written to the log, and the request moves on
''' to the message page.
''' </summary>
Public Class ValviNixLockIPList
    Inherits Control
    Implements INamingContainer
    Private _ForumConfig As ValviNixCheck.ForumConfig
    ''' <summary>
    ''' Path of the user control that CreateChildControls loads through Page.LoadControl. The
    ''' Template property can replace it, but only before the child controls are created.
    ''' </summary>
    Private _Template As String = "Images/ValviNix/Template/ValviNixLockIPList.ascx"
    Private Submit_UnLock As Button
    ''' <summary>
    ''' Bound only once, inside InitializeTemplate, so DataSource must be set before the child
    ''' controls are built. A later assignment is not shown.
    ''' </summary>
    Private _DataSource As ArrayList
    ''' <summary>
    ''' ID of the Repeater inside the loaded template that receives _DataSource.
    ''' </summary>
    Private _ControlName As String

    Public WriteOnly Property ForumConfig() As ValviNixCheck.ForumConfig
        Set(ByVal Value As ValviNixCheck.ForumConfig)
            _ForumConfig = Value
        End Set
    End Property

    '论坛模板文件
    Public WriteOnly Property Template() As String
        Set(ByVal Value As String)
            _Template = Value
        End Set
    End Property

    '数据源
    Public WriteOnly Property DataSource() As ArrayList
        Set(ByVal Value As ArrayList)
            _DataSource = Value
        End Set
    End Property

    '控件ID
    Public WriteOnly Property ControlName() As String
        Set(ByVal Value As String)
            _ControlName = Value
        End Set
    End Property


    ''' <summary>
    ''' Loads the template and wires it before adding it to Controls. The button handler and the
    ''' data binding are therefore in place before the control tree takes part in postback event
    ''' dispatch.
    ''' </summary>
    Protected Overrides Sub CreateChildControls()
        Dim ctrl As Control
        ctrl = CType(Page.LoadControl(_Template), Control)
        InitializeTemplate(ctrl)
        Controls.Add(ctrl)
    End Sub

    Private Sub InitializeTemplate(ByVal Ctl As Control)
        Dim MyDataList As Repeater
        ' The template must contain a Button with this exact ID, or the AddHandler below fails on
        ' Nothing.
        Submit_UnLock = CType(Ctl.FindControl("Submit_UnLock"), Button)
        AddHandler Submit_UnLock.Click, AddressOf Submit_UnLock_Click

        MyDataList = CType(Ctl.FindControl(_ControlName), Repeater)
        MyDataList.DataSource = _DataSource
        MyDataList.DataBind()
    End Sub

    ''' <summary>
    ''' The IP comes from the raw posted "ID" field, not from a control property. Single quotes are
    ''' stripped each time the field is read, so the unlock call, the log entry and the message all
    ''' see the same text.
    ''' </summary>
    Public Sub Submit_UnLock_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' An empty or missing field goes straight to the error message page. Server.Transfer ends
        ' the current request, so nothing after it runs.
        If HttpContext.Current.Request.Form("ID") = "" Then
            HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=请指定正确的参数。")
        Else
            If _ForumConfig.IIxneTroData.ValviNixUnLockIP(HttpContext.Current.Request.Form("ID").Replace("'", "")) = True Then
                ' The log entry is written only after the data layer reports success, and it
                ' records the acting user and the current page path.
                _ForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "解除限制IP" & "<b>" & HttpContext.Current.Request.Form("ID").Replace("'", "") & "</b>", 1, _ForumConfig.ValviNixUser.UserName, HttpContext.Current.Request.CurrentExecutionFilePath)
                HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=解除限制IP" & "<b>" & HttpContext.Current.Request.Form("ID").Replace("'", "") & "</b>" & "成功！")
            Else
                HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=发生未知错误。" & "," & "解除限制IP" & "<b>" & HttpContext.Current.Request.Form("ID").Replace("'", "") & "</b>" & "失败。")
            End If
        End If
    End Sub
End Class


''' <summary>
''' Admin form for adding or editing one forum menu entry. InitializeTemplate finds the template's
''' fields and fills the category dropdown, and in edit mode it preloads the entry named by the
''' MenuID query value. Submit_Click checks the input, builds a menu object and saves it through
''' ValviNixAddMenu with a mode flag. It then logs the change and transfers to the message page.
''' </summary>
Public Class ValviNixAddMenu
    Inherits Control
    Implements INamingContainer
    Private _ForumConfig As ValviNixCheck.ForumConfig
    Private _Template As String = "Images/ValviNix/Template/ValviNixAddMenu.ascx"
    Private MenuName As TextBox
    Private MenuUrl As TextBox
    Private MenuKey As TextBox
    Private IsShow As RadioButtonList
    ''' <summary>
    ''' Nested dropdown control, declared below in this file. It renders the menu categories and is
    ''' located in the template by ID.
    ''' </summary>
    Private MyValviNixMenus As ValviNixMenus
    Private ShowAction As Literal
    Private Submit As Button
    ''' <summary>
    ''' When True, the form edits the menu whose MenuID is in the query string. When False, it
    ''' creates a new one.
    ''' </summary>
    Private _IsModify As Boolean = False

    Public WriteOnly Property ForumConfig() As ValviNixCheck.ForumConfig
        Set(ByVal Value As ValviNixCheck.ForumConfig)
            _ForumConfig = Value
        End Set
    End Property

    '论坛模板文件
    Public WriteOnly Property Template() As String
        Set(ByVal Value As String)
            _Template = Value
        End Set
    End Property

    Public WriteOnly Property IsModify() As Boolean
        Set(ByVal Value As Boolean)
            _IsModify = Value
        End Set
    End Property

    ''' <summary>
    ''' A postback looks up posted fields before the page's Load hands on the config; the
    ''' children wait for it, and the page reads their fields after Load.
    ''' </summary>
    Protected Overrides Sub EnsureChildControls()
        ' Skipping the base call leaves ChildControlsCreated False, so a later call, once the
        ' config is set, still builds the children.
        If Not _ForumConfig Is Nothing Then MyBase.EnsureChildControls()
    End Sub

    Protected Overrides Sub CreateChildControls()
        Dim ctrl As Control
        ctrl = CType(Page.LoadControl(_Template), Control)
        InitializeTemplate(ctrl)
        Controls.Add(ctrl)
    End Sub

    Private Sub InitializeTemplate(ByVal Ctl As Control)
        MenuName = CType(Ctl.FindControl("MenuName"), TextBox)
        MenuUrl = CType(Ctl.FindControl("MenuUrl"), TextBox)
        MenuKey = CType(Ctl.FindControl("MenuKey"), TextBox)
        IsShow = CType(Ctl.FindControl("IsShow"), RadioButtonList)
        Submit = CType(Ctl.FindControl("Submit"), Button)
        MyValviNixMenus = CType(Ctl.FindControl("MyValviNixMenus"), ValviNixMenus)
        ShowAction = CType(Ctl.FindControl("ShowAction"), Literal)

        ' Only the data source is handed over here. The dropdown builds its HTML in its own
        ' Render, so it can draw this list later in the page cycle.
        MyValviNixMenus.DataSource = _ForumConfig.IIxneTroData.ValviNixMenuClassList()

        ' ShowMenu runs before the Click handler is attached. Its Server.Transfer for an unknown
        ' MenuID therefore ends the request before any submit is handled.
        If _IsModify Then
            ShowMenu()
        End If
        AddHandler Submit.Click, AddressOf Submit_Click
    End Sub

    Public Sub Submit_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim ErrMessages As String
        Dim IsError As Boolean

        ' Messages pile up comma-joined. For example, an empty name and an empty key give
        ' "请输入菜单名称。,请输入菜单关键代码。".
        If MenuName.Text.Trim = "" Then
            IsError = True
            ErrMessages = "请输入菜单名称。"
        End If

        If MenuKey.Text.Trim = "" Then
            If IsError Then
                ErrMessages &= ",请输入菜单关键代码。"
            Else
                ErrMessages = "请输入菜单关键代码。"
            End If
            IsError = True
        ElseIf Not _ForumConfig.ValviNixIsInteger(MenuKey.Text.Trim) OrElse CDbl(MenuKey.Text.Trim) > 255 Then
            If IsError Then
                ErrMessages &= ",菜单关键代码必须为数字。"
            Else
                ErrMessages = "菜单关键代码必须为数字。"
            End If
            IsError = True
        End If

        If IsError Then
            HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & ErrMessages)
        Else
            Dim m_ValviNixMenu As New Components.ValviNixMenu

            m_ValviNixMenu.MenuName = MenuName.Text.Replace("'", "").Trim
            m_ValviNixMenu.MenuUrl = MenuUrl.Text.Replace("'", "").Trim
            m_ValviNixMenu.MenuKey = CType(MenuKey.Text.Trim, Byte)
            ' ClassOrders comes from the raw posted form field named "ClassOrders", not from the
            ' dropdown object. It converts to a Byte, matching the option values that
            ' ValviNixMenus renders.
            m_ValviNixMenu.ClassOrders = CType(HttpContext.Current.Request.Form("ClassOrders"), Byte)
            m_ValviNixMenu.IsShow = CType(IsShow.SelectedValue, Byte)

            If _IsModify Then
                ' In edit mode the record ID comes from the query string again, not from a hidden
                ' field. It must therefore still match the MenuID that ShowMenu loaded.
                m_ValviNixMenu.MenuID = CType(HttpContext.Current.Request.QueryString("MenuID"), Integer)
                ' The first argument picks the operation: 1 saves an edit of MenuID, and 0 (below)
                ' adds a new menu. A True return means success.
                If _ForumConfig.IIxneTroData.ValviNixAddMenu(1, m_ValviNixMenu) Then
                    _ForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "修改论坛菜单" & "<b>" & m_ValviNixMenu.MenuName & "</b>", 1, _ForumConfig.ValviNixUser.UserName, HttpContext.Current.Request.CurrentExecutionFilePath)
                    HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=修改论坛菜单" & "<b>" & m_ValviNixMenu.MenuName & "</b>" & "成功！")
                Else
                    HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=发生未知错误。" & "," & "修改论坛菜单" & "<b>" & m_ValviNixMenu.MenuName & "</b>" & "失败。")
                End If
            Else
                If _ForumConfig.IIxneTroData.ValviNixAddMenu(0, m_ValviNixMenu) Then
                    _ForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "添加论坛菜单" & "<b>" & m_ValviNixMenu.MenuName & "</b>", 1, _ForumConfig.ValviNixUser.UserName, HttpContext.Current.Request.CurrentExecutionFilePath)
                    HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=添加论坛菜单" & "<b>" & m_ValviNixMenu.MenuName & "</b>" & "成功！")
                Else
                    HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=发生未知错误。" & "," & "添加论坛菜单" & "<b>" & m_ValviNixMenu.MenuName & "</b>" & "失败。")
                End If
            End If

            ' Reached only when no Transfer fired. Every branch above ends in Server.Transfer,
            ' which ends the request first.
            m_ValviNixMenu = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Loads the menu named by the MenuID query value into the form fields. A returned MenuID of 0
    ''' is treated as not found and sent to the error page.
    ''' </summary>
    Private Sub ShowMenu()
        Dim m_ValviNixMenu As Components.ValviNixMenu
        m_ValviNixMenu = _ForumConfig.IIxneTroData.ValviNixGetMenu(CType(HttpContext.Current.Request.QueryString("MenuID"), Integer))

        If m_ValviNixMenu.MenuID = 0 Then
            HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=请指定正确的参数。" & "," & "没有找到你要搜索的菜单。")
        Else
            MenuName.Text = m_ValviNixMenu.MenuName
            MenuUrl.Text = m_ValviNixMenu.MenuUrl
            MenuKey.Text = CStr(m_ValviNixMenu.MenuKey)
            MyValviNixMenus.SelectValue = m_ValviNixMenu.ClassOrders
            ' The category cannot be changed while editing. The select is rendered with the
            ' Disabled attribute.
            MyValviNixMenus.Enabled = False

            IsShow.ClearSelection()
            ' Maps stored IsShow values to radio positions: 1 selects item 0, 0 selects item 2,
            ' and any other value selects item 1. The template's RadioButtonList must therefore
            ' hold at least three items in that order.
            If m_ValviNixMenu.IsShow = 0 Then
                IsShow.Items(2).Selected = True
            ElseIf m_ValviNixMenu.IsShow = 1 Then
                IsShow.Items(0).Selected = True
            Else
                IsShow.Items(1).Selected = True
            End If
            ' The name is HTML-encoded here because it is written into a Literal. The TextBox
            ' assignments above need no encoding.
            ShowAction.Text = "修改论坛菜单[" & HttpUtility.HtmlEncode(m_ValviNixMenu.MenuName) & "]"
        End If
        m_ValviNixMenu = Nothing
    End Sub
End Class


''' <summary>
''' Read-only admin list that binds a menu collection to a named Repeater inside its template. It
''' has no buttons and no postback handling.
''' </summary>
Public Class ValviNixMenuList
    Inherits Control
    Implements INamingContainer
    Private _ForumConfig As ValviNixCheck.ForumConfig
    Private _Template As String = "Images/ValviNix/Template/ValviNixMenuList.ascx"
    Private _DataSource As Components.ValviNixMenus
    Private _ControlName As String

    Public WriteOnly Property ForumConfig() As ValviNixCheck.ForumConfig
        Set(ByVal Value As ValviNixCheck.ForumConfig)
            _ForumConfig = Value
        End Set
    End Property

    '论坛模板文件
    Public WriteOnly Property Template() As String
        Set(ByVal Value As String)
            _Template = Value
        End Set
    End Property

    '数据源
    Public WriteOnly Property DataSource() As Components.ValviNixMenus
        Set(ByVal Value As Components.ValviNixMenus)
            _DataSource = Value
        End Set
    End Property

    '控件ID
    Public WriteOnly Property ControlName() As String
        Set(ByVal Value As String)
            _ControlName = Value
        End Set
    End Property

    Protected Overrides Sub CreateChildControls()
        Dim ctrl As Control
        ctrl = CType(Page.LoadControl(_Template), Control)
        InitializeTemplate(ctrl)
        Controls.Add(ctrl)
    End Sub

    ''' <summary>
    ''' Binding happens during child control creation. Both DataSource and ControlName must be set
    ''' before then, or the Repeater lookup or the binding uses empty values.
    ''' </summary>
    Private Sub InitializeTemplate(ByVal Ctl As Control)
        Dim MyDataList As Repeater
        MyDataList = CType(Ctl.FindControl(_ControlName), Repeater)
        MyDataList.DataSource = _DataSource
        MyDataList.DataBind()
    End Sub
End Class


''' <summary>
''' Draws a plain HTML select of menu categories straight into the output. It creates no server
''' controls, so its value comes back only as a posted form field named by Name.
''' </summary>
Public Class ValviNixMenus
    Inherits UserControl
    Private _DataSource As Components.ValviNixMenus
    Private _Name As String = "ValviNixMenuList"
    Private _DefaultText As String = "请选择菜单分类"
    ''' <summary>
    ''' Compared against each menu's ClassOrders to mark the selected option. It defaults to 0,
    ''' which is also the value of the leading default option.
    ''' </summary>
    Private _SelectValue As Byte
    ''' <summary>
    ''' When set, selecting an option navigates the browser to this prefix with the option value
    ''' appended. For example, a prefix of "List.aspx?ID=" and value 3 give "List.aspx?ID=3".
    ''' </summary>
    Private _JumpUrl As String
    Private _Enabled As Boolean = True

    Public WriteOnly Property DataSource() As Components.ValviNixMenus
        Set(ByVal Value As Components.ValviNixMenus)
            _DataSource = Value
        End Set
    End Property

    Public WriteOnly Property Name() As String
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property

    Public WriteOnly Property DefaultText() As String
        Set(ByVal Value As String)
            _DefaultText = Value
        End Set
    End Property

    Public WriteOnly Property SelectValue() As Byte
        Set(ByVal Value As Byte)
            _SelectValue = Value
        End Set
    End Property

    Public WriteOnly Property JumpUrl() As String
        Set(ByVal Value As String)
            _JumpUrl = Value
        End Set
    End Property

    Public WriteOnly Property Enabled() As Boolean
        Set(ByVal Value As Boolean)
            _Enabled = Value
        End Set
    End Property

    Protected Overrides Sub Render(ByVal Writer As HtmlTextWriter)
        Dim MyValviNixMenus As StringBuilder = New StringBuilder
        Dim LoopCounter As Integer
        Dim Menu As Components.ValviNixMenu

        ' JumpUrl takes precedence: once it is set, the Disabled attribute is never written, even
        ' when Enabled is False. Options with an empty value do not navigate, but every option
        ' here carries a number.
        If _JumpUrl <> "" Then
            MyValviNixMenus.Append("<select name=""" & _Name & """ onchange=""if(this.options[this.selectedIndex].value!=''){location='" & _JumpUrl & "'+this.options[this.selectedIndex].value;}"">")
        Else
            If _Enabled Then
                MyValviNixMenus.Append("<select name=""" & _Name & """>")
            Else
                MyValviNixMenus.Append("<select name=""" & _Name & """ Disabled>")
            End If
        End If

        ' The leading option always posts 0 and is never marked Selected. A real category whose
        ' ClassOrders equals _SelectValue wins the selection instead.
        MyValviNixMenus.Append("<Option Value=""0"">" & _DefaultText & "</Option>")
        ' Each option's value is the category's ClassOrders, not its ID. Only the display name is
        ' HTML-encoded.
        For LoopCounter = 0 To _DataSource.Count - 1
            Menu = CType(_DataSource.Item(LoopCounter), Components.ValviNixMenu)
            If Menu.ClassOrders = _SelectValue Then
                MyValviNixMenus.Append("<Option Value=""" & CStr(Menu.ClassOrders) & """ Selected>" & HttpUtility.HtmlEncode(Menu.MenuName) & "</Option>")
            Else
                MyValviNixMenus.Append("<Option Value=""" & CStr(Menu.ClassOrders) & """>" & HttpUtility.HtmlEncode(Menu.MenuName) & "</Option>")
            End If
        Next
        MyValviNixMenus.Append("</Select>")
        Writer.Write(MyValviNixMenus.ToString)
    End Sub
End Class


''' <summary>
''' Admin form for adding or editing a quick-launch shortcut (name, URL, image, size and tooltip)
''' owned by the current user. It follows the same load, prefill, validate, save, log and transfer
''' flow as ValviNixAddMenu, but saves through ValviNixSaveQuickLaunch.
''' </summary>
Public Class ValviNixAddQuick
    Inherits Control
    Implements INamingContainer
    Private _ForumConfig As ValviNixCheck.ForumConfig
    Private _Template As String = "Images/ValviNix/Template/ValviNixAddQuick.ascx"
    Private QuickName As TextBox
    Private QuickUrl As TextBox
    Private QuickPic As TextBox
    Private PicWidth As TextBox
    Private PicHeight As TextBox
    Private QuickTitle As TextBox
    Private ShowAction As Literal
    Private Submit As Button
    Private _IsModify As Boolean = False

    Public WriteOnly Property ForumConfig() As ValviNixCheck.ForumConfig
        Set(ByVal Value As ValviNixCheck.ForumConfig)
            _ForumConfig = Value
        End Set
    End Property

    '论坛模板文件
    Public WriteOnly Property Template() As String
        Set(ByVal Value As String)
            _Template = Value
        End Set
    End Property

    Public WriteOnly Property IsModify() As Boolean
        Set(ByVal Value As Boolean)
            _IsModify = Value
        End Set
    End Property

    ''' <summary>
    ''' A postback looks up posted fields before the page's Load hands on the config; the
    ''' children wait for it, and the page reads their fields after Load.
    ''' </summary>
    Protected Overrides Sub EnsureChildControls()
        ' Same guard as in ValviNixAddMenu: the children, and any preloading by ShowQuick, wait
        ' until ForumConfig has been assigned.
        If Not _ForumConfig Is Nothing Then MyBase.EnsureChildControls()
    End Sub

    Protected Overrides Sub CreateChildControls()
        Dim ctrl As Control
        ctrl = CType(Page.LoadControl(_Template), Control)
        InitializeTemplate(ctrl)
        Controls.Add(ctrl)
    End Sub

    Private Sub InitializeTemplate(ByVal Ctl As Control)
        QuickName = CType(Ctl.FindControl("QuickName"), TextBox)
        QuickUrl = CType(Ctl.FindControl("QuickUrl"), TextBox)
        QuickPic = CType(Ctl.FindControl("QuickPic"), TextBox)
        PicWidth = CType(Ctl.FindControl("PicWidth"), TextBox)
        PicHeight = CType(Ctl.FindControl("PicHeight"), TextBox)
        Submit = CType(Ctl.FindControl("Submit"), Button)
        QuickTitle = CType(Ctl.FindControl("QuickTitle"), TextBox)
        ShowAction = CType(Ctl.FindControl("ShowAction"), Literal)

        If _IsModify Then
            ShowQuick()
        End If
        AddHandler Submit.Click, AddressOf Submit_Click
    End Sub

    Public Sub Submit_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim ErrMessages As String
        Dim IsError As Boolean

        If QuickName.Text.Trim = "" Then
            IsError = True
            ErrMessages = "请输入快捷方式名称。"
        End If

        If QuickUrl.Text.Trim = "" Then
            If IsError Then
                ErrMessages &= ",请输入快捷方式地址。"
            Else
                ErrMessages = "请输入快捷方式地址。"
            End If
            IsError = True
        End If

        If QuickPic.Text.Trim = "" Then
            If IsError Then
                ErrMessages &= ",请输入快捷方式图片。"
            Else
                ErrMessages = "请输入快捷方式图片。"
            End If
            IsError = True
        End If

        ' Width and height get two checks: empty first, then numeric and no greater than 255. That
        ' keeps the Byte conversions below from overflowing. For example, "256" is rejected and
        ' "255" is accepted.
        If PicWidth.Text.Trim = "" Then
            If IsError Then
                ErrMessages &= ",请输入快捷方式图片宽度。"
            Else
                ErrMessages = "请输入快捷方式图片宽度。"
            End If
            IsError = True
        ElseIf Not _ForumConfig.ValviNixIsInteger(PicWidth.Text.Trim()) OrElse CDbl(PicWidth.Text.Trim()) > 255 Then
            If IsError Then
                ErrMessages &= ",快捷方式图片宽度必须为小于255的数字。"
            Else
                ErrMessages = "快捷方式图片宽度必须为小于255的数字。"
            End If
            IsError = True
        End If

        If PicHeight.Text.Trim = "" Then
            If IsError Then
                ErrMessages &= ",请输入快捷方式图片高度。"
            Else
                ErrMessages = "请输入快捷方式图片高度。"
            End If
            IsError = True
        ElseIf Not _ForumConfig.ValviNixIsInteger(PicHeight.Text.Trim()) OrElse CDbl(PicHeight.Text.Trim()) > 255 Then
            If IsError Then
                ErrMessages &= ",快捷方式图片高度必须为小于255的数字。"
            Else
                ErrMessages = "快捷方式图片高度必须为小于255的数字。"
            End If
            IsError = True
        End If

        If IsError Then
            HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & ErrMessages)
        Else
            Dim m_ValviNixQuickLaunch As New Components.ValviNixQuickLaunch

            m_ValviNixQuickLaunch.QuickName = QuickName.Text.Replace("'", "").Trim
            m_ValviNixQuickLaunch.QuickUrl = QuickUrl.Text.Replace("'", "").Trim
            m_ValviNixQuickLaunch.QuickPic = QuickPic.Text.Replace("'", "").Trim
            m_ValviNixQuickLaunch.PicWidth = CType(PicWidth.Text.Trim, Byte)
            m_ValviNixQuickLaunch.PicHeight = CType(PicHeight.Text.Trim, Byte)

            m_ValviNixQuickLaunch.QuickTitle = QuickTitle.Text.Replace("'", "").Trim
            ' The shortcut is stamped with the signed-in user's name, which ties it to the owner
            ' used by ShowQuick's lookup.
            m_ValviNixQuickLaunch.UserName = _ForumConfig.ValviNixUser.UserName

            If _IsModify Then
                ' The ID being edited is reread from the query string on submit, so the form must
                ' post back to the same URL that carried QuickID.
                m_ValviNixQuickLaunch.QuickID = CType(HttpContext.Current.Request.QueryString("QuickID"), Integer)
                If _ForumConfig.IIxneTroData.ValviNixSaveQuickLaunch(1, m_ValviNixQuickLaunch) Then
                    _ForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "修改论坛快捷方式" & "<b>" & m_ValviNixQuickLaunch.QuickName & "</b>", 1, _ForumConfig.ValviNixUser.UserName, HttpContext.Current.Request.CurrentExecutionFilePath)
                    HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=修改论坛快捷方式" & "<b>" & m_ValviNixQuickLaunch.QuickName & "</b>" & "成功！")
                Else
                    HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=发生未知错误。" & "," & "修改论坛快捷方式" & "<b>" & m_ValviNixQuickLaunch.QuickName & "</b>" & "失败。")
                End If
            Else
                If _ForumConfig.IIxneTroData.ValviNixSaveQuickLaunch(0, m_ValviNixQuickLaunch) Then
                    _ForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "添加论坛快捷方式" & "<b>" & m_ValviNixQuickLaunch.QuickName & "</b>", 1, _ForumConfig.ValviNixUser.UserName, HttpContext.Current.Request.CurrentExecutionFilePath)
                    HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=添加论坛快捷方式" & "<b>" & m_ValviNixQuickLaunch.QuickName & "</b>" & "成功！")
                Else
                    HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=发生未知错误。" & "," & "添加论坛快捷方式" & "<b>" & m_ValviNixQuickLaunch.QuickName & "</b>" & "失败。")
                End If
            End If

            m_ValviNixQuickLaunch = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Looks up the shortcut by QuickID together with the current user name. A returned QuickID of
    ''' 0 is treated as not found, or as belonging to someone else, and ends the request at the
    ''' error page.
    ''' </summary>
    Private Sub ShowQuick()
        Dim m_ValviNixQuickLaunch As Components.ValviNixQuickLaunch
        m_ValviNixQuickLaunch = _ForumConfig.IIxneTroData.ValviNixGetQuickLaunch(CType(HttpContext.Current.Request.QueryString("QuickID"), Integer), _ForumConfig.ValviNixUser.UserName)

        If m_ValviNixQuickLaunch.QuickID = 0 Then
            HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=请指定正确的参数。" & "," & "没有找到你要搜索的快捷方式或者你指定了其他管理员的快捷方式。")
        Else
            QuickName.Text = m_ValviNixQuickLaunch.QuickName
            QuickUrl.Text = m_ValviNixQuickLaunch.QuickUrl
            QuickPic.Text = m_ValviNixQuickLaunch.QuickPic
            PicWidth.Text = CType(m_ValviNixQuickLaunch.PicWidth, String)
            PicHeight.Text = CType(m_ValviNixQuickLaunch.PicHeight, String)
            QuickTitle.Text = m_ValviNixQuickLaunch.QuickTitle

            ShowAction.Text = "修改论坛菜单[" & HttpUtility.HtmlEncode(m_ValviNixQuickLaunch.QuickName) & "]"
        End If
        m_ValviNixQuickLaunch = Nothing
    End Sub
End Class


''' <summary>
''' Draws the signed-in user's quick-launch shortcuts as a table of image links, LineSize cells to a
''' row. The HTML is built once in CreateChildControls and added as a single LiteralControl.
''' </summary>
Public Class ValviNixQuickLaunch
    Inherits Control
    Private _LineSize As Byte = 15   '行宽，单位为TD个数

    Protected Overrides Sub OnInit(ByVal e As EventArgs)
        MyBase.OnInit(e)
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
    End Sub

    Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
        MyBase.OnPreRender(e)
    End Sub

    Protected Overrides Sub CreateChildControls()
        Controls.Add(New LiteralControl(ValviNix_QuickLaunch()))
    End Sub

    Private Function ValviNix_QuickLaunch() As String
        ' The control builds its own config object instead of receiving one from the page. The
        ' shortcuts it reads are those of the user that this config resolves.
        Dim m_ForumConfig As New ValviNixCheck.ForumConfig("δ֪")
        Dim m_ValviNixQuickLaunchs As Components.ValviNixQuickLanuchs
        Dim m_ValviNixQuickLaunch As Components.ValviNixQuickLaunch
        m_ValviNixQuickLaunchs = m_ForumConfig.IIxneTroData.ValviNix_QuickLaunch(m_ForumConfig.ValviNixUser.UserName)
        Dim QuickCount As Integer = 0
        Dim LoopCounter1, QuickLoopCounter, RowSize, LastCounter As Integer

        ' Row count is the ceiling of Count / LineSize. For example, 31 shortcuts with 15 per row
        ' give 31 Mod 15 = 1, so 2 + 1 = 3 rows. Zero shortcuts give zero rows and an empty table.
        ' LineSize must be nonzero, since integer Mod by 0 throws.
        If m_ValviNixQuickLaunchs.Count Mod _LineSize = 0 Then
            LastCounter = m_ValviNixQuickLaunchs.Count \ _LineSize
        Else
            LastCounter = m_ValviNixQuickLaunchs.Count \ _LineSize + 1
        End If

        Dim QuickLaunch As StringBuilder
        QuickLaunch = New StringBuilder
        QuickLaunch.Append("<Table Border=0>")

        For LoopCounter1 = 1 To LastCounter
            QuickLaunch.Append("<tr>")

            For QuickLoopCounter = 1 To _LineSize
                QuickLaunch.Append("<td align=center>")
                ' Every row is filled out to LineSize cells. Once QuickCount passes the last
                ' shortcut, the remaining cells stay empty: 31 items in 3 rows leave 14 blank
                ' cells.
                If QuickCount < m_ValviNixQuickLaunchs.Count Then
                    m_ValviNixQuickLaunch = CType(m_ValviNixQuickLaunchs.Item(QuickCount), Components.ValviNixQuickLaunch)
                    ' Each link opens in the frame named "Main". URL, image and title are
                    ' HTML-encoded. The width and height are Byte values and go in as plain
                    ' numbers.
                    QuickLaunch.Append("<a href=""" & HttpUtility.HtmlEncode(m_ValviNixQuickLaunch.QuickUrl) & """ target=""Main""><img src=""" & HttpUtility.HtmlEncode(m_ValviNixQuickLaunch.QuickPic) & """ Width=""" & CType(m_ValviNixQuickLaunch.PicWidth, String) & """ Height=""" & CType(m_ValviNixQuickLaunch.PicHeight, String) & """ Title=""" & HttpUtility.HtmlEncode(m_ValviNixQuickLaunch.QuickTitle) & """ class=""outcolor"" onMouseOver=""this.className='overcolor';"" onMouseOut=""this.className='outcolor';"" onClick=""this.className='clickcolor';""></a>")
                End If
                QuickLaunch.Append("</td>")
                ' Counts every cell, empty ones included. This makes it the running index into the
                ' shortcut collection.
                QuickCount = QuickCount + 1
            Next
            QuickLaunch.Append("</tr>")
        Next
        QuickLaunch.Append("</Table>")

        Return QuickLaunch.ToString
    End Function

    '行宽，单位为TD个数
    Property LineSize() As Byte
        Get
            Return _LineSize
        End Get
        Set(ByVal Value As Byte)
            _LineSize = Value
        End Set
    End Property
End Class


''' <summary>
''' Read-only admin list that binds a quick-launch collection to the Repeater named by ControlName
''' inside its template.
''' </summary>
Public Class ValviNixQuickList
    Inherits Control
    Implements INamingContainer
    Private _ForumConfig As ValviNixCheck.ForumConfig
    Private _Template As String = "Images/ValviNix/Template/ValviNixQuickList.ascx"
    Private _DataSource As Components.ValviNixQuickLanuchs
    Private _ControlName As String

    Public WriteOnly Property ForumConfig() As ValviNixCheck.ForumConfig
        Set(ByVal Value As ValviNixCheck.ForumConfig)
            _ForumConfig = Value
        End Set
    End Property

    '论坛模板文件
    Public WriteOnly Property Template() As String
        Set(ByVal Value As String)
            _Template = Value
        End Set
    End Property

    '数据源
    Public WriteOnly Property DataSource() As Components.ValviNixQuickLanuchs
        Set(ByVal Value As Components.ValviNixQuickLanuchs)
            _DataSource = Value
        End Set
    End Property

    '控件ID
    Public WriteOnly Property ControlName() As String
        Set(ByVal Value As String)
            _ControlName = Value
        End Set
    End Property

    Protected Overrides Sub CreateChildControls()
        Dim ctrl As Control
        ctrl = CType(Page.LoadControl(_Template), Control)
        InitializeTemplate(ctrl)
        Controls.Add(ctrl)
    End Sub

    Private Sub InitializeTemplate(ByVal Ctl As Control)
        Dim MyDataList As Repeater

        MyDataList = CType(Ctl.FindControl(_ControlName), Repeater)
        MyDataList.DataSource = _DataSource
        MyDataList.DataBind()
    End Sub
End Class


''' <summary>
''' Admin panel with two buttons that both hand off to the update page. One refreshes the forum
''' given in the current ForumID query value, and the other omits ForumID.
''' </summary>
Public Class ValviNixUpdate
    Inherits Control
    Implements INamingContainer
    Private _ForumConfig As ValviNixCheck.ForumConfig
    Private _Template As String = "Images/ValviNix/Template/ValviNixUpdate.ascx"
    Private Submit_UpdateForum As Button
    Private Submit_UpdateAll As Button

    Public WriteOnly Property ForumConfig() As ValviNixCheck.ForumConfig
        Set(ByVal Value As ValviNixCheck.ForumConfig)
            _ForumConfig = Value
        End Set
    End Property

    '论坛模板文件
    Public WriteOnly Property Template() As String
        Set(ByVal Value As String)
            _Template = Value
        End Set
    End Property

    Protected Overrides Sub CreateChildControls()
        Dim ctrl As Control
        ctrl = CType(Page.LoadControl(_Template), Control)
        InitializeTemplate(ctrl)
        Controls.Add(ctrl)
    End Sub

    Private Sub InitializeTemplate(ByVal Ctl As Control)
        Submit_UpdateForum = CType(Ctl.FindControl("Submit_UpdateForum"), Button)
        Submit_UpdateAll = CType(Ctl.FindControl("Submit_UpdateAll"), Button)
        AddHandler Submit_UpdateForum.Click, AddressOf Submit_UpdateForum_Click
        AddHandler Submit_UpdateAll.Click, AddressOf Submit_UpdateAll_Click
    End Sub

    Public Sub Submit_UpdateForum_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Passes on the current request's ForumID query value as given. When the page has none,
        ' the target receives an empty ForumID.
        HttpContext.Current.Server.Transfer("ValviNix_ShowUpdate.aspx?ActionType=UpdateForum&ForumID=" & HttpContext.Current.Request.QueryString("ForumID"))
    End Sub

    Public Sub Submit_UpdateAll_Click(ByVal sender As Object, ByVal e As EventArgs)
        HttpContext.Current.Server.Transfer("ValviNix_ShowUpdate.aspx?ActionType=UpdateForum")
    End Sub
End Class


''' <summary>
''' Admin form that asks for a range of post IDs and, once the range is valid, transfers to the
''' update page with ActionType=UpdatePost and both bounds in the query string.
''' </summary>
Public Class ValviNixUpdatePost
    Inherits Control
    Implements INamingContainer
    Private _ForumConfig As ValviNixCheck.ForumConfig
    Private _Template As String = "Images/ValviNix/Template/ValviNixUpdatePost.ascx"
    Private Submit_Repair As Button
    Private BeginID As TextBox
    Private EndID As TextBox
    ''' <summary>
    ''' Start ID handed in through DBeginID. Values above 1 prefill the form with a 1000-ID range.
    ''' </summary>
    Private _BeginID As Integer = 1

    Public WriteOnly Property ForumConfig() As ValviNixCheck.ForumConfig
        Set(ByVal Value As ValviNixCheck.ForumConfig)
            _ForumConfig = Value
        End Set
    End Property

    '论坛模板文件
    Public WriteOnly Property Template() As String
        Set(ByVal Value As String)
            _Template = Value
        End Set
    End Property

    '起始ID
    Public WriteOnly Property DBeginID() As Integer
        Set(ByVal Value As Integer)
            _BeginID = Value
        End Set
    End Property

    Protected Overrides Sub CreateChildControls()
        Dim ctrl As Control
        ctrl = CType(Page.LoadControl(_Template), Control)
        InitializeTemplate(ctrl)
        Controls.Add(ctrl)
    End Sub

    Private Sub InitializeTemplate(ByVal Ctl As Control)
        BeginID = CType(Ctl.FindControl("BeginID"), TextBox)
        EndID = CType(Ctl.FindControl("EndID"), TextBox)

        ' Prefills only when a start above 1 was given. For example, 2001 gives BeginID 2001 and
        ' EndID 3000 (2001 + 999). With the default of 1, both text boxes keep the template's own
        ' content.
        If _BeginID > 1 Then
            BeginID.Text = CStr(_BeginID)
            EndID.Text = CStr(_BeginID + 999)
        End If
        Submit_Repair = CType(Ctl.FindControl("Submit_Repair"), Button)
        AddHandler Submit_Repair.Click, AddressOf Submit_Repair_Click
    End Sub

    Public Sub Submit_Repair_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim ErrMessages As String
        Dim IsError As Boolean = False

        ' Each bound is first checked for emptiness, then for being an integer. Errors for both
        ' bounds are comma-joined, the same way as in the other forms.
        If BeginID.Text.Trim = "" Then
            IsError = True
            ErrMessages = "请输入开始帖子ID。"
        ElseIf Not _ForumConfig.ValviNixIsInteger(BeginID.Text.Trim) Then
            IsError = True
            ErrMessages = "开始帖子ID只能为整数。"
        End If

        If EndID.Text.Trim = "" Then
            IsError = True
            If ErrMessages = "" Then
                ErrMessages = "请输入结束帖子ID。"
            Else
                ErrMessages += ",请输入结束帖子ID。"
            End If
        ElseIf Not _ForumConfig.ValviNixIsInteger(EndID.Text.Trim) Then
            IsError = True
            If ErrMessages = "" Then
                ErrMessages = "结束帖子ID只能为整数。"
            Else
                ErrMessages += ",结束帖子ID只能为整数。"
            End If
        End If

        ' The order check runs only when both bounds passed. Its message replaces any earlier
        ' text. For example, 500 to 400 is rejected, while equal bounds such as 400 to 400 pass.
        If Not IsError Then
            If CType(BeginID.Text.Trim, Integer) > CType(EndID.Text.Trim, Integer) Then
                IsError = True
                ErrMessages = "开始帖子ID必须小于结束帖子ID。"
            End If
        End If

        If IsError Then
            HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & ErrMessages)
        Else
            ' The trimmed text of both boxes goes into the query string as typed, since validation
            ' has already confirmed that each is an integer.
            HttpContext.Current.Server.Transfer("ValviNix_ShowUpdate.aspx?ActionType=UpdatePost&BeginID=" & BeginID.Text.Trim & "&EndID=" & EndID.Text.Trim)
        End If
    End Sub
End Class
End Namespace
