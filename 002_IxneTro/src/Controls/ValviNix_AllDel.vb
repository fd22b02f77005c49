' Offers four bulk deletions on one templated form: posts older than a number of days, topics with
' no reply within a number of days, all posts of one user, and users with no login within the
' chosen number of days. Each button has its own handler. The handler reads its input plus a board
' ID from Request.Form, calls IIxneTroData.ValviNix_AllDel with mode 1 to 4, and treats a result
' of 0 as success. Success writes an admin log entry through ValviNixInsertIntoLog, then transfers
' to ValviNix_Message.aspx with MessageType=1. Other outcomes transfer with MessageType=0.
' ForumConfig must be set before any click is handled.
Imports System

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Imports IxneTro.ValviNixFunction
Imports IxneTro.ValviNixCheck

Namespace Controls
    ''' <summary>
    ''' Admin panel with four bulk deletions, each on its own button. Each handler checks its input,
    ''' calls ValviNix_AllDel with a mode number and reports the outcome through
    ''' ValviNix_Message.aspx.
    ''' </summary>
    Public Class ValviNix_AllDel
        Inherits Control
        Implements INamingContainer  '例化子控件

#Region "类中变量定义"
        ''' <summary>
        ''' Each instance uses the ForumConfig assigned to it.
        ''' </summary>
        Private _ForumConfig As ForumConfig

        ''' <summary>
        ''' Path loaded by Page.LoadControl. Template replaces it only before CreateChildControls.
        ''' </summary>
        Private _Template As String = "Images/ValviNix/Template/ValviNix_AllDel.ascx" 'htmlTemplate文件

        ''' <summary>
        ''' Inputs bound by ID from the template. NoLogin is a drop-down, so its values come from
        ''' the template's item list, not free text.
        ''' </summary>
        Private TimeLimited As TextBox
        Private NoReply As TextBox
        Private UserName As TextBox
        Private NoLogin As DropDownList

        Private Submit_TimeLimited As Button
        Private Submit_NoReply As Button
        Private Submit_UserName As Button
        Private Submit_NoLogin As Button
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
        ''' Every field is looked up under its own name as the template ID. A missing button leaves
        ''' its field Nothing and AddHandler throws.
        ''' </summary>
        Private Sub InitializeTemplate(ByVal Ctl As Control)
            TimeLimited = DirectCast(Ctl.FindControl("TimeLimited"), TextBox)
            NoReply = DirectCast(Ctl.FindControl("NoReply"), TextBox)
            UserName = DirectCast(Ctl.FindControl("UserName"), TextBox)
            NoLogin = DirectCast(Ctl.FindControl("NoLogin"), DropDownList)

            Submit_TimeLimited = DirectCast(Ctl.FindControl("Submit_TimeLimited"), Button)
            Submit_NoReply = DirectCast(Ctl.FindControl("Submit_NoReply"), Button)
            Submit_UserName = DirectCast(Ctl.FindControl("Submit_UserName"), Button)
            Submit_NoLogin = DirectCast(Ctl.FindControl("Submit_NoLogin"), Button)

            AddHandler Submit_TimeLimited.Click, AddressOf Submit_TimeLimited_Click
            AddHandler Submit_NoReply.Click, AddressOf Submit_NoReply_Click
            AddHandler Submit_UserName.Click, AddressOf Submit_UserName_Click
            AddHandler Submit_NoLogin.Click, AddressOf Submit_NoLogin_Click
        End Sub
#End Region

        '以下为批量操作功能:
        Public Sub Submit_TimeLimited_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Local alias for the current request, used for the board form field and for the page
            ' path written to the log.
            Dim Request As HttpRequest = HttpContext.Current.Request
            Dim Result As Integer

            ' Only this emptiness test trims. ValviNixIsInteger, the log text and the messages get
            ' TimeLimited.Text as typed, and only the ValviNix_AllDel call gets the trimmed value.
            If TimeLimited.Text.Trim() = "" Then
                HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & "请指定正确的参数。")
            Else
                If Not _ForumConfig.ValviNixIsInteger(TimeLimited.Text) Then
                    HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & "请指定正确的参数。")
                Else
                    ' Mode 1 takes the board from the ForumID form field and the day count as
                    ' text, and passes 0 for the last two arguments.
                    Result = _ForumConfig.IIxneTroData.ValviNix_AllDel(1, CInt(Request.Form("ForumID")), TimeLimited.Text.Trim(), 0, 0)

                    If Result = 0 Then
                        ' The log entry is written only on success and before the transfer,
                        ' because Server.Transfer does not hand control back to this handler.
                        _ForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "删除<b>" & TimeLimited.Text & "天前</b>的帖子数据", 1, _ForumConfig.ValviNixUser.UserName, Request.CurrentExecutionFilePath)
                        HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=" & "删除<b>" & TimeLimited.Text & "天前</b>的帖子数据成功！")
                    Else
                        HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & "发生未知错误。," & "删除<b>" & TimeLimited.Text & "天前</b>的帖子数据失败。")
                    End If
                End If
            End If
        End Sub

        Public Sub Submit_NoReply_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim Request As HttpRequest = HttpContext.Current.Request
            Dim Result As Integer

            If NoReply.Text.Trim() = "" Then
                HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & "请指定正确的参数。")
            Else
                If Not _ForumConfig.ValviNixIsInteger(NoReply.Text) Then
                    HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & "请指定正确的参数。")
                Else
                    ' Mode 2 reads its board from a separate form field, ForumID1, independent of
                    ' the field mode 1 uses.
                    Result = _ForumConfig.IIxneTroData.ValviNix_AllDel(2, CInt(Request.Form("ForumID1")), NoReply.Text.Trim(), 0, 0)

                    If Result = 0 Then
                        _ForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "删除<b>" & NoReply.Text & "天内没有回复</b>的主题数据", 1, _ForumConfig.ValviNixUser.UserName, Request.CurrentExecutionFilePath)
                        HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=" & "删除<b>" & NoReply.Text & "天内没有回复</b>的主题数据成功！")
                    Else
                        HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & "发生未知错误。," & "删除<b>" & NoReply.Text & "天内没有回复</b>的主题数据失败。")
                    End If
                End If
            End If
        End Sub

        Public Sub Submit_UserName_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim Request As HttpRequest = HttpContext.Current.Request
            Dim Result As Integer

            ' A user name gets no integer test. Any non-empty name is passed on trimmed.
            If UserName.Text.Trim() = "" Then
                HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=请输入你所要删除的用户名。")
            Else
                ' Mode 3 takes its board from ForumID2 and also passes items 4 and 5 of
                ' Default_UserSetting, converted with CInt.
                Result = _ForumConfig.IIxneTroData.ValviNix_AllDel(3, CInt(Request.Form("ForumID2")), UserName.Text.Trim(), CInt(_ForumConfig.CIxneTro.Default_UserSetting(4)), CInt(_ForumConfig.CIxneTro.Default_UserSetting(5)))

                ' Mode 3 has two named failures besides success: 1 when the user is not in the
                ' forum, and 2 when the user ranks moderator or above. Any other value is reported
                ' as an unknown error.
                If Result = 0 Then
                    ' The name is HTML-encoded for the log. In the query string it is also
                    ' URL-encoded with the request's ContentEncoding, so characters such as & or #
                    ' cannot cut the SucMessages value short.
                    _ForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "删除用户<b>" & HttpUtility.HtmlEncode(UserName.Text) & "</b>的帖子数据", 1, _ForumConfig.ValviNixUser.UserName, Request.CurrentExecutionFilePath)
                    HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=" & "删除用户<b>" & HttpUtility.UrlEncode(HttpUtility.HtmlEncode(UserName.Text), Request.ContentEncoding) & "</b>的帖子数据成功！")
                ElseIf Result = 1 Then
                    HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & "在论坛中没有你要删除的用户。," & "删除帖子数据失败。")
                ElseIf Result = 2 Then
                    HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & "你所要删除的用户为版主以上级别，不能批量删除。," & "删除帖子数据失败。")
                Else
                    HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & "发生未知错误。," & "删除用户<b>" & HttpUtility.UrlEncode(HttpUtility.HtmlEncode(UserName.Text), Request.ContentEncoding) & "</b>的帖子数据失败。")
                End If
            End If
        End Sub

        Public Sub Submit_NoLogin_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim Request As HttpRequest = HttpContext.Current.Request
            Dim Result As Integer

            ' Mode 4 acts on users rather than a board, so the board argument is 0. The day count
            ' is the drop-down's SelectedValue, used without an integer check.
            Result = _ForumConfig.IIxneTroData.ValviNix_AllDel(4, 0, NoLogin.SelectedValue, 0, 0)

            If Result = 0 Then
                _ForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "删除<b>" & NoLogin.SelectedValue & "天内没有登陆</b>的用户数据", 1, _ForumConfig.ValviNixUser.UserName, Request.CurrentExecutionFilePath)
                HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=" & "删除<b>" & NoLogin.SelectedValue & "天内没有登陆</b>的用户数据成功！")
            Else
                HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & "发生未知错误。," & "删除<b>" & NoLogin.SelectedValue & "天内没有登陆</b>的用户数据失败。")
            End If
        End Sub
    End Class
End Namespace
