Imports System
Imports System.ComponentModel.Design
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports IxneTro.ValviNixCheck
Imports IxneTro.Components
Imports IxneTro.Components.Admin

Namespace Controls
    ''' <summary>
    ''' Admin user list. It loads the template at _Template and binds its group selector and
    ''' repeater; on the first request it also configures the pager from the query string. On
    ''' postback it instead wires the action button, whose handler validates posted fields, runs the
    ''' user action and transfers to the message page. ForumConfig and DataSource must be set before
    ''' child controls are built.
    ''' </summary>
    Public Class ValviNixUserList
        Inherits Control
        Implements INamingContainer

#Region "Controls-Properties"
        ''' <summary>
        ''' Used as a full path, unlike the other list controls, which prefix the skin folder.
        ''' </summary>
        Dim _Template As String = "Images/ValviNix/Template/ValviNixUserList.ascx"
        Dim _ControlName As String = "ValviNixUserList"
        Private _DataSource As ValviNixUsers
        Dim MyValviNixUserGroups As ValviNixUserGroups
        Dim MyValviNixSplitPage As ValviNixSplitPage2

        Private _ForumConfig As ForumConfig

        Public WriteOnly Property Template() As String
            Set(ByVal Value As String)
                _Template = Value
            End Set
        End Property

        Public WriteOnly Property DataSource() As ValviNixUsers
            Set(ByVal Value As ValviNixUsers)
                _DataSource = Value
            End Set
        End Property

        Public WriteOnly Property ControlName() As String
            Set(ByVal Value As String)
                _ControlName = Value
            End Set
        End Property

        Public WriteOnly Property ForumConfig() As ForumConfig
            Set(ByVal Value As ForumConfig)
                _ForumConfig = Value
            End Set
        End Property
#End Region
        ''' <summary>
        ''' A postback looks up posted fields before the page's Load hands on the config; the
        ''' children wait for it, and the page reads their fields after Load.
        ''' </summary>
        Protected Overrides Sub EnsureChildControls()
            If Not _ForumConfig Is Nothing Then MyBase.EnsureChildControls()
        End Sub

        Protected Overloads Overrides Sub CreateChildControls()
            Dim childTab As Control

            childTab = Page.LoadControl(_Template)
            InitializeTemplate(childTab)
            Controls.Add(childTab)
        End Sub

        Private Sub InitializeTemplate(ByVal Ctl As Control)
            ' The template must hold a ValviNixUserGroups control with this ID; it receives the
            ' group list from the data layer on every request.
            MyValviNixUserGroups = CType(Ctl.FindControl("MyValviNixUserGroups"), ValviNixUserGroups)
            MyValviNixUserGroups.DataSource = _ForumConfig.IIxneTroData.ValviNixUserGroups
            Submit_Action = CType(Ctl.FindControl("Submit_Action"), Button)
            ' The click handler is attached only on postback, before the page raises events. The
            ' pager is set only on the first request, while the repeater below is bound on both.
            If Page.IsPostBack Then
                AddHandler Submit_Action.Click, AddressOf Submit_Action_Click
            Else
                MyValviNixSplitPage = CType(Ctl.FindControl("MyValviNixSplitPage"), ValviNixSplitPage2)
                MyValviNixSplitPage.TotalRec = _DataSource.UserCount
                MyValviNixSplitPage.CurrentPage = CurrentPage()
                ' The pager link carries the current ActionType and SearchType query values, so
                ' paging stays within the same listing.
                MyValviNixSplitPage.FileUrl = "ValviNix_User.aspx?ActionType=" & HttpContext.Current.Request.QueryString("ActionType") & "&SearchType=" & HttpContext.Current.Request.QueryString("SearchType")
            End If

            Dim MyValviNixRepeater As Repeater
            MyValviNixRepeater = CType(Ctl.FindControl(_ControlName), Repeater)
            MyValviNixRepeater.DataSource = _DataSource
            MyValviNixRepeater.DataBind()
        End Sub

        ''' <summary>
        ''' A missing, empty or non-integer Page value gives 1; for example, "?Page=3" gives 3 and
        ''' "?Page=abc" gives 1.
        ''' </summary>
        Private Function CurrentPage() As Integer
            If HttpContext.Current.Request.QueryString("Page") = "" Then
                CurrentPage = 1
            Else
                If _ForumConfig.ValviNixIsInteger(HttpContext.Current.Request.QueryString("Page")) = False Then
                    CurrentPage = 1
                Else
                    CurrentPage = CInt(HttpContext.Current.Request.QueryString("Page"))
                End If
            End If
            CurrentPage = CurrentPage
        End Function

        Public Sub Submit_Action_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim ErrMsg As String
            Dim s As Boolean = False
            With HttpContext.Current.Request
                ' ErrMsg starts as Nothing, which VB compares equal to "", so the first message is
                ' assigned directly and a second one is appended after a comma.
                If .Form("UserAction") = "" Then
                    ErrMsg = "请指定正确的参数。"
                    s = True
                End If
                If .Form("UserID") = "" Then
                    s = True
                    If ErrMsg = "" Then
                        ErrMsg = "请选择你要操作的对象（用户）。"
                    Else
                        ErrMsg = ErrMsg + ",请选择你要操作的对象（用户）。"
                    End If
                End If
                If s Then
                    ' When both fields are empty, the two messages are sent together, joined by a
                    ' comma; Server.Transfer ends the current request.
                    HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" + ErrMsg)
                    Exit Sub
                End If

                ' UserAction is converted with CByte and ValviNixUserGroup with CInt, so
                ' non-numeric or out-of-range values throw before the call. Single quotes are
                ' removed from UserID, and entries 4 and 5 of the default user settings are passed
                ' through. A true result writes a log entry naming the users and the action before
                ' the success transfer.
                If _ForumConfig.IIxneTroData.ValviNixUserAction(CByte(.Form("UserAction")), .Form("UserID").Replace("'", ""), CInt(.Form("ValviNixUserGroup")), CInt(_ForumConfig.CIxneTro.Default_UserSetting(4)), CInt(_ForumConfig.CIxneTro.Default_UserSetting(5))) Then
                    _ForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "对用户<b>" + .Form("UserID") + "</b>进行了操作（操作类型：" + .Form("UserAction") + "）", 1, _ForumConfig.ValviNixUser.UserName, .CurrentExecutionFilePath)
                    HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=操作成功！")
                Else
                    HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=发生未知错误。,操作失败。")
                End If
            End With
        End Sub

        ''' <summary>
        ''' Assigned in InitializeTemplate; the template must contain a Button with the ID
        ''' Submit_Action.
        ''' </summary>
        Private Submit_Action As Button

    End Class
End Namespace
