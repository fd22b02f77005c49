' Shows a templated form with a start and an end user ID and checks them on click. A valid range
' is sent to ValviNix_ShowUpdate.aspx with ActionType=UpdateUserPost, and errors to
' ValviNix_Message.aspx. The template and its controls are bound in CreateChildControls, which
' needs Template and DBeginID assigned beforehand, and the handler needs ForumConfig.
Imports System

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Imports IxneTro.ValviNixFunction
Imports IxneTro.ValviNixCheck

Namespace Controls
    ''' <summary>
    ''' Admin panel that checks a user ID range and hands it to ValviNix_ShowUpdate.aspx to recount
    ''' user post counts. The recount itself happens on that page.
    ''' </summary>
    Public Class ValviNixUpdateUserPost
        Inherits Control
        Implements INamingContainer  '例化子控件

#Region "类中变量定义"
        ''' <summary>
        ''' Each instance keeps the value assigned to it.
        ''' </summary>
        Private _ForumConfig As ForumConfig

        ''' <summary>
        ''' Path of the user control loaded as the panel's template. Override via Template before
        ''' child controls are built.
        ''' </summary>
        Private _Template As String = "Images/ValviNix/Template/ValviNixUpdateUserPost.ascx" 'htmlTemplate文件

        Private Submit_ReCountPost As Button

        Private BeginID As TextBox
        Private EndID As TextBox

        ''' <summary>
        ''' Prefill start ID. The default 1 means no prefill.
        ''' </summary>
        Private _BeginID As Integer = 1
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

        Public WriteOnly Property DBeginID() As Integer
            Set(ByVal Value As Integer)
                _BeginID = Value
            End Set
        End Property

        Protected Overrides Sub CreateChildControls()
            ' Fields are found before the control is added to the tree. The template must supply
            ' BeginID, EndID and Submit_ReCountPost by those IDs, otherwise AddHandler throws on
            ' Nothing.
            Dim C As Control = Page.LoadControl(_Template)
            InitializeTemplate(C)
            Controls.Add(C)
        End Sub

        Private Sub InitializeTemplate(ByVal Ctl As Control)
            BeginID = DirectCast(Ctl.FindControl("BeginID"), TextBox)
            EndID = DirectCast(Ctl.FindControl("EndID"), TextBox)

            ' Prefills a 100-user range. DBeginID 501 gives 501 and 600.
            If _BeginID > 1 Then
                BeginID.Text = _BeginID
                EndID.Text = _BeginID + 99
            End If

            Submit_ReCountPost = DirectCast(Ctl.FindControl("Submit_ReCountPost"), Button)
            AddHandler Submit_ReCountPost.Click, AddressOf Submit_ReCountPost_Click
        End Sub
#End Region


        Public Sub Submit_ReCountPost_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim ErrMessages As String
            Dim CheckError As Boolean = False

            ' Both boxes are always checked, on trimmed text, so one click can report two
            ' problems.
            If BeginID.Text.Trim() = "" Then
                CheckError = True
                ErrMessages = "请输入开始用户ID。"
            Else
                If Not _ForumConfig.ValviNixIsInteger(BeginID.Text.Trim()) Then
                    CheckError = True
                    ErrMessages = "开始用户ID只能为整数。"
                End If
            End If

            If EndID.Text.Trim() = "" Then
                CheckError = True
                ' VB treats the still-Nothing ErrMessages as "", giving the plain message. After a
                ' start-ID error, the text is appended after a comma.
                If ErrMessages = "" Then
                    ErrMessages = "请输入结束用户ID。"
                Else
                    ErrMessages = ErrMessages & ",请输入结束用户ID。"
                End If
            Else
                If Not _ForumConfig.ValviNixIsInteger(EndID.Text.Trim()) Then
                    CheckError = True
                    If ErrMessages = "" Then
                        ErrMessages = "结束用户ID只能为整数。"
                    Else
                        ErrMessages = ErrMessages & ",结束用户ID只能为整数。"
                    End If
                End If
            End If

            ' Range order is tested only once both are integers. 7 to 3 is refused, 7 to 7 is
            ' accepted.
            If Not CheckError Then
                If CInt(BeginID.Text.Trim()) > CInt(EndID.Text.Trim()) Then
                    CheckError = True
                    ErrMessages = "开始用户ID必须小于结束用户ID。"
                End If
            End If

            If CheckError Then
                ' Server.Transfer hands the request on with the messages or the trimmed range in
                ' the query string.
                HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & ErrMessages)
            Else
                HttpContext.Current.Server.Transfer("ValviNix_ShowUpdate.aspx?ActionType=UpdateUserPost&BeginID=" & BeginID.Text.Trim() & "&EndID=" & EndID.Text.Trim())
            End If
        End Sub
    End Class
End Namespace
