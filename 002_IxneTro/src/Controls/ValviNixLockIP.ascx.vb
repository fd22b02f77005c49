' A server control for adding a locked IP range. CreateChildControls loads an .ascx template,
' finds its BeginIP, EndIP and Submit controls, and wires the button. On click, it checks that
' both fields are filled and converts each address to a number. It then saves the range through
' ForumConfig's data layer, logs it, and transfers to the message page with the result.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Controls
    Public Class ValviNixLockIP
        Inherits System.Web.UI.Control
        Implements System.Web.UI.INamingContainer

        ''' <summary>
        ''' This field belongs to each instance, so every request keeps the value its own page
        ''' assigned.
        ''' </summary>
        Private _ForumConfig As IxneTro.ValviNixCheck.ForumConfig
        ''' <summary>
        ''' This is the default template path. The Template property replaces it and must be set
        ''' before CreateChildControls loads the template.
        ''' </summary>
        Private _Template As String = "Images/ValviNix/Template/ValviNixLockIP.ascx"

        '=== Controls on form ===


        Private BeginIP As Global.System.Web.UI.WebControls.TextBox
        Private EndIP As Global.System.Web.UI.WebControls.TextBox
        Private Submit As Global.System.Web.UI.WebControls.Button


        '=== End of controls ===


        Public WriteOnly Property ForumConfig() As IxneTro.ValviNixCheck.ForumConfig
            Set(ByVal value As IxneTro.ValviNixCheck.ForumConfig)
                _ForumConfig = value
            End Set
        End Property

        Public WriteOnly Property Template() As String
            Set(ByVal value As String)
                _Template = value
            End Set
        End Property

        Protected Overrides Sub CreateChildControls()

            '=== Load template and register with page ===
            Dim objTemplateControl As Control = Page.LoadControl(_Template)
            InitializeTemplate(objTemplateControl)
            Controls.Add(objTemplateControl)

        End Sub

        Private Sub InitializeTemplate(ByVal Ctl As Control)

            '=== Map variables to controls on form ===

            BeginIP = CType(Ctl.FindControl("BeginIP"), Global.System.Web.UI.WebControls.TextBox)
            EndIP = CType(Ctl.FindControl("EndIP"), Global.System.Web.UI.WebControls.TextBox)
            ' FindControl returns Nothing when an ID is absent. So the template must contain
            ' controls named BeginIP, EndIP and Submit, or the AddHandler below fails.
            Submit = CType(Ctl.FindControl("Submit"), Global.System.Web.UI.WebControls.Button)
            '初始化事件
            AddHandler Submit.Click, AddressOf Submit_Click

        End Sub

        Public Sub Submit_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim ErrMessage As String
            Dim ErrBo As Boolean
            If BeginIP.Text.Trim = "" Then
                ErrBo = True
                ErrMessage = "请输入起始IP。"
            End If
            If EndIP.Text.Trim = "" Then
                ' When both fields are empty, the two messages are joined with a comma into one
                ' string.
                If ErrBo Then
                    ErrMessage += ",请输入结束IP。"
                Else
                    ErrMessage = "请输入结束IP。"
                End If
                ErrBo = True
            End If
            If ErrBo Then
                HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & ErrMessage)
            Else
                Dim ItemInfo As New IxneTro.Components.ValviNixLockIP
                ' Single quotes are stripped and the text is trimmed. That cleaned text is both
                ' converted to a number and stored as SIP1 or SIP2.
                ItemInfo.IP1 = SIP2IP(BeginIP.Text.Replace("'", "").Trim)
                ItemInfo.IP2 = SIP2IP(EndIP.Text.Replace("'", "").Trim)
                ItemInfo.SIP1 = BeginIP.Text.Replace("'", "").Trim
                ItemInfo.SIP2 = EndIP.Text.Replace("'", "").Trim
                If _ForumConfig.IIxneTroData.ValviNixAddLockIP(ItemInfo) Then
                    ' The log entry is written only when the add call returns True.
                    _ForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "限制IP<b>" & ItemInfo.SIP1 & "--" & ItemInfo.SIP2 & "</b>", 1, _ForumConfig.ValviNixUser.UserName, HttpContext.Current.Request.CurrentExecutionFilePath)
                    HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=限制IP<b>" & ItemInfo.SIP1 & "--" & ItemInfo.SIP2 & "</b>成功！")
                Else
                    HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=发生未知错误。,限制IP<b>" & ItemInfo.SIP1 & "--" & ItemInfo.SIP2 & "</b>失败。")
                End If
                ItemInfo = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Expects four dot-separated numeric parts. With fewer than three dots, InStr returns 0
        ''' and Left gets a negative length, which throws.
        ''' </summary>
        Private Function SIP2IP(ByVal SIP As String) As Double
            Dim IP As Double

            Dim IP1 As String = Microsoft.VisualBasic.Left(SIP, InStr(SIP, ".") - 1)
            SIP = Microsoft.VisualBasic.Mid(SIP, InStr(SIP, ".") + 1)
            Dim IP2 As String = Microsoft.VisualBasic.Left(SIP, InStr(SIP, ".") - 1)
            SIP = Microsoft.VisualBasic.Mid(SIP, InStr(SIP, ".") + 1)
            Dim IP3 As String = Microsoft.VisualBasic.Left(SIP, InStr(SIP, ".") - 1)
            Dim IP4 As String = Microsoft.VisualBasic.Mid(SIP, InStr(SIP, ".") + 1)
            IP = Convert.ToDouble(IP1) * 256 * 256 * 256 + CInt(IP2) * 256 * 256 + CInt(IP3) * 256 + CInt(IP4) - 1

            Return IP
        End Function

    End Class
End Namespace
