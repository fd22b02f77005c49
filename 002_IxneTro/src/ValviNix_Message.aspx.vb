''' <summary>
''' Shared result page for the admin pages: it turns query-string text into a list of messages for
''' the message control. MessageType=1 is treated as success and anything else as an error, where
''' ErrType=1 gives a fixed pair of access-denied messages.
''' </summary>
Public Class ValviNix_Message
    Inherits System.Web.UI.Page

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents LitForum_Name As System.Web.UI.WebControls.Literal
    Protected WithEvents MyValviNixMessage As IxneTro.Controls.ValviNixMessage

    'NOTE: 以下占位符声明是 Web 窗体设计器所必需的。
    '不要删除或移动它。
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: 该方法调用是 Web 窗体设计器所必需的
        '不要使用代码编辑器修改它。
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Response.Expires = -1
        Response.ExpiresAbsolute = Now()
        Response.CacheControl = "no-cache"

        Dim MyValviNixForumConfig As New IxneTro.ValviNixCheck.ForumConfig("未知")

        ' The forum name with an error-prompt suffix is used as the title, whatever the message
        ' type.
        LitForum_Name.Text = MyValviNixForumConfig.CIxneTro.Default_Info(0) & "错误提示"

        Dim IHDLabMessages As New IxneTro.Components.ValviNixMessages()
        Dim MyValviNixMessageCom As IxneTro.Components.ValviNixMessage

        Dim i As Integer
        ' CDbl accepts any numeric text, so "1" and "1.0" both mean success.
        If CDbl(Request.QueryString("MessageType")) = 1 Then
            MyValviNixMessage.MessageType = 1
            Dim ShowMessages As String = Request.QueryString("SucMessages")

            If ShowMessages <> "" Then
                ' Chr(44) is a comma, so each comma-separated piece becomes one message. For
                ' example, "A,B" gives two messages, and an empty parameter gives none.
                Dim aryMessage() As String = ShowMessages.Split(Chr(44))
                For i = 0 To aryMessage.Length - 1
                    MyValviNixMessageCom = New IxneTro.Components.ValviNixMessage
                    MyValviNixMessageCom.Message = aryMessage(i)
                    IHDLabMessages.Add(MyValviNixMessageCom)
                Next
            End If
        Else

            Dim strErrType As String = Request.QueryString("ErrType")

            ' ErrType=1 is what ValviNix_Menu sends for non-admins. This branch ignores
            ' ErrMessages and adds the two fixed texts.
            If strErrType = CStr(1) Then
                MyValviNixMessageCom = New IxneTro.Components.ValviNixMessage
                MyValviNixMessageCom.Message = "本页面为管理员专用，请<a href=ValviNix_Login.aspx>登录</a>后进入。"
                IHDLabMessages.Add(MyValviNixMessageCom)

                MyValviNixMessageCom = New IxneTro.Components.ValviNixMessage
                MyValviNixMessageCom.Message = "您没有管理本页面的权限。"
                IHDLabMessages.Add(MyValviNixMessageCom)
            Else

                Dim ShowMessages As String = Request.QueryString("ErrMessages")

                If ShowMessages <> "" Then
                    Dim aryMessage() As String = ShowMessages.Split(Chr(44))
                    For i = 0 To aryMessage.Length - 1
                        MyValviNixMessageCom = New IxneTro.Components.ValviNixMessage
                        MyValviNixMessageCom.Message = aryMessage(i)
                        IHDLabMessages.Add(MyValviNixMessageCom)
                    Next
                End If
            End If
        End If

        ' Only the success branch sets MessageType, so errors leave it as the control has it.
        MyValviNixMessage.DataSource = IHDLabMessages

        MyValviNixForumConfig = Nothing
    End Sub

End Class
