' Moves posts from one board to another in bulk through IIxneTroData.ValviNix_AllMove, either
' posts older than a number of days (mode 1) or posts by one named user (mode 2). Each handler
' runs all its checks first, including that source and target boards differ. It then either
' transfers the joined messages to ValviNix_Message.aspx or runs the move. A result of 0 logs the
' action through ValviNixInsertIntoLog and reports success, and other results report failure.
' ForumConfig must be set before a click is handled.
Imports System

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Imports IxneTro.ValviNixFunction
Imports IxneTro.ValviNixCheck

Namespace Controls
    ''' <summary>
    ''' Admin panel that moves posts from one board to another, either by age in days or by author,
    ''' through ValviNix_AllMove.
    ''' </summary>
    Public Class ValviNix_AllMove
        Inherits Control
        Implements INamingContainer  '例化子控件

#Region "类中变量定义"
        ''' <summary>
        ''' Each instance keeps the ForumConfig assigned to it.
        ''' </summary>
        Private _ForumConfig As ForumConfig

        ''' <summary>
        ''' Template path for Page.LoadControl. It can be replaced through Template before child
        ''' controls are created.
        ''' </summary>
        Private _Template As String = "Images/ValviNix/Template/ValviNix_AllMove.ascx" 'htmlTemplate文件

        Private TimeLimited As TextBox
        Private UserName As TextBox

        Private Submit_TimeLimited As Button
        Private Submit_UserName As Button
#End Region

#Region "属性设置和控件初始化"
        Public WriteOnly Property ForumConfig() As ForumConfig
            Set(ByVal Value As ForumConfig)
                _ForumConfig = Value
            End Set
        End Property

        Public WriteOnly Property Template() As String
            Set(ByVal Value As String)
                _Template = Value
            End Set
        End Property

        Protected Overrides Sub CreateChildControls()
            Dim C As Control = Page.LoadControl(_Template)
            InitializeTemplate(C)
            Controls.Add(C)
        End Sub

        ''' <summary>
        ''' The template must contain controls with these four IDs. A missing button leaves its
        ''' field Nothing and AddHandler throws.
        ''' </summary>
        Private Sub InitializeTemplate(ByVal Ctl As Control)
            TimeLimited = DirectCast(Ctl.FindControl("TimeLimited"), TextBox)
            UserName = DirectCast(Ctl.FindControl("UserName"), TextBox)

            Submit_TimeLimited = DirectCast(Ctl.FindControl("Submit_TimeLimited"), Button)
            Submit_UserName = DirectCast(Ctl.FindControl("Submit_UserName"), Button)

            AddHandler Submit_TimeLimited.Click, AddressOf Submit_TimeLimited_Click
            AddHandler Submit_UserName.Click, AddressOf Submit_UserName_Click
        End Sub
#End Region


        Public Sub Submit_TimeLimited_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim ErrMessages As String
            Dim CheckError As Boolean
            Dim Request As HttpRequest = HttpContext.Current.Request
            Dim Result As Integer

            ' CheckError flips on any failed check, while ErrMessages collects every message text.
            CheckError = False

            If TimeLimited.Text.Trim() = "" Then
                CheckError = True
                ErrMessages = "请指定正确的参数。"
            Else
                ' Only the emptiness test trims. ValviNixIsInteger receives the raw text.
                If Not _ForumConfig.ValviNixIsInteger(TimeLimited.Text) Then
                    CheckError = True
                    ErrMessages = "请指定正确的参数。"
                End If
            End If

            ' Source and target come from OldForumID and NewForumID and are compared as raw
            ' strings, so "3" against "3" is refused. This check runs even when the day count
            ' failed, so both messages can appear together.
            If Request.Form("OldForumID") = Request.Form("NewForumID") Then
                CheckError = True
                ' An unassigned ErrMessages is Nothing, which VB's <> treats as equal to "", so
                ' the plain form is chosen. After an earlier message, the new one follows a comma.
                If ErrMessages <> "" Then
                    ErrMessages = ErrMessages & ",不能在同一版面进行移动操作。"
                Else
                    ErrMessages = "不能在同一版面进行移动操作。"
                End If
            End If

            If CheckError Then
                HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & ErrMessages)
            Else
                ' CInt on both board IDs runs only after validation passed. The day count goes as
                ' trimmed text.
                Result = _ForumConfig.IIxneTroData.ValviNix_AllMove(1, CInt(Request.Form("OldForumID")), CInt(Request.Form("NewForumID")), TimeLimited.Text.Trim())

                If Result = 0 Then
                    ' The log is written before Server.Transfer, since the transfer does not
                    ' return to this handler.
                    _ForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "移动<b>" & TimeLimited.Text & "天前</b>的帖子数据", 1, _ForumConfig.ValviNixUser.UserName, Request.CurrentExecutionFilePath)
                    HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=" & "移动<b>" & TimeLimited.Text & "天前</b>的帖子数据成功！")
                Else
                    HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & "发生未知错误。," & "移动<b>" & TimeLimited.Text & "天前</b>的帖子数据失败。")
                End If
            End If
        End Sub

        Public Sub Submit_UserName_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim ErrMessages As String
            Dim CheckError As Boolean
            Dim Request As HttpRequest = HttpContext.Current.Request
            Dim Result As Integer

            CheckError = False

            ' The name is checked only for emptiness.
            If UserName.Text.Trim() = "" Then
                CheckError = True
                ErrMessages = "请输入你所要删除的用户名。"
            End If

            ' The by-user move uses its own board fields, OldForumID1 and NewForumID1, separate
            ' from the age-based pair.
            If Request.Form("OldForumID1") = Request.Form("NewForumID1") Then
                CheckError = True
                If ErrMessages <> "" Then
                    ErrMessages = ErrMessages & ",不能在同一版面进行移动操作。"
                Else
                    ErrMessages = "不能在同一版面进行移动操作。"
                End If
            End If

            If CheckError Then
                HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & ErrMessages)
            Else
                Result = _ForumConfig.IIxneTroData.ValviNix_AllMove(2, CInt(Request.Form("OldForumID1")), CInt(Request.Form("NewForumID1")), UserName.Text.Trim())

                ' Result 1 means the named user was not found in the forum. Any value other than 0
                ' or 1 is reported as an unknown error.
                If Result = 0 Then
                    _ForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "移动用户<b>" & HttpUtility.HtmlEncode(UserName.Text) & "</b>的帖子数据", 1, _ForumConfig.ValviNixUser.UserName, Request.CurrentExecutionFilePath)
                    ' HTML-encoding guards the markup of the message page, and URL-encoding with
                    ' ContentEncoding keeps the name intact as a query-string value.
                    HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=" & "移动用户<b>" & HttpUtility.UrlEncode(HttpUtility.HtmlEncode(UserName.Text), Request.ContentEncoding) & "</b>的帖子数据成功！")
                ElseIf Result = 1 Then
                    HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & "在论坛中没有你要移动的用户。," & "移动帖子数据失败。")
                Else
                    HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & "发生未知错误。," & "移动用户<b>" & HttpUtility.UrlEncode(HttpUtility.HtmlEncode(UserName.Text), Request.ContentEncoding) & "</b>的帖子数据失败。")
                End If
            End If
        End Sub
    End Class
End Namespace
