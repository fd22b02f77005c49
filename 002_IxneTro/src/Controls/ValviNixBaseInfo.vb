Imports IxneTro.Components 
Imports IxneTro.Components.DataProvider
Imports IxneTro.Components.Utils

Namespace Controls
    '=================================================================
    '定义 类 'ValviNixBaseInfo'
    '=================================================================
    Public Class ValviNixBaseInfo
        Inherits System.Web.UI.Control
        Implements System.Web.UI.INamingContainer

        ''' <summary>
        ''' _Template is a file name under the skin's template folder when _IsFront is set, and a
        ''' full path otherwise; _ControlName is the ID of the Repeater inside that template.
        ''' </summary>
        Private _Template As String, _ControlName As String
        Private _IsFront As Boolean = False
        Private MyValviNixLogin As ValviNixLogin
        Private _ForumConfig As IxneTro.ValviNixCheck.ForumConfig
        Public WriteOnly Property Template() As String
            Set(ByVal Value As String)
                _Template = Value
            End Set

        End Property
        Public WriteOnly Property ControlName() As String
            Set(ByVal Value As String)
                _ControlName = Value
            End Set
        End Property
        ''' <summary>
        ''' The String value is converted to Boolean on assignment, so "True" or "False" work and
        ''' any other text throws an invalid cast.
        ''' </summary>
        Public WriteOnly Property IsFront() As String
            Set(ByVal Value As String)
                _IsFront = Value
            End Set
        End Property
        Public WriteOnly Property ForumConfig() As IxneTro.ValviNixCheck.ForumConfig
            Set(ByVal Value As IxneTro.ValviNixCheck.ForumConfig)
                _ForumConfig = Value
            End Set
        End Property

        ''' <summary>
        ''' A postback looks up posted fields before the page's Load hands on the config; the
        ''' children wait for it, and the page reads their fields after Load.
        ''' </summary>
        Protected Overrides Sub EnsureChildControls()
            If Not _ForumConfig Is Nothing Then MyBase.EnsureChildControls()
        End Sub

        Protected Overrides Sub CreateChildControls()

            '将模板装入一个临时控件
            Dim Ctl As System.Web.UI.Control
            ' Front mode adds the skin's template folder in front, e.g. folder "Skins/Default/"
            ' and _Template "BaseInfo.ascx" load "Skins/Default/BaseInfo.ascx".
            If _IsFront Then
                Ctl = Page.LoadControl(_ForumConfig.ValviNixSkin.Template & _Template)
            Else
                Ctl = Page.LoadControl(_Template)
            End If

            '对该控件进行初始化
            InitializeTemplate(Ctl)

            '加入到控件集合
            Me.Controls.Add(Ctl)

        End Sub

        Private Sub InitializeTemplate(ByVal Ctl As System.Web.UI.Control)

            ' Front templates must hold a ValviNixLogin with ID MyValviNixLogin; it stays hidden
            ' unless the user ID is zero or negative, and then it gets the config and the skin's
            ' ValviNixQuickLogin.ascx as its template.
            If _IsFront Then
                MyValviNixLogin = CType(Ctl.FindControl("MyValviNixLogin"), ValviNixLogin) : MyValviNixLogin.Visible = False
                If _ForumConfig.ValviNixUser.UserID <= 0 Then
                    MyValviNixLogin.ForumConfig = _ForumConfig
                    MyValviNixLogin.Visible = True
                    MyValviNixLogin.Template = _ForumConfig.ValviNixSkin.Template & "ValviNixQuickLogin.ascx"
                End If
            End If

            Dim Rep As System.Web.UI.WebControls.Repeater
            ' Both modes read the base info from _ForumConfig, so the config is needed even when
            ' _IsFront is false.
            Dim ValviNixBaseInfo As Components.Admin.ValviNixBaseInfo = _ForumConfig.IIxneTroData.ValviNixBaseInfo
            Dim ValviNixBaseInfoList As New IxneTro.Components.Admin.ValviNixBaseInfos()
            ' The single object is wrapped in a one-element list so the Repeater renders exactly
            ' one item from it.
            ValviNixBaseInfoList.Add(ValviNixBaseInfo)
            Rep = CType(Ctl.FindControl(_ControlName), System.Web.UI.WebControls.Repeater)
            Rep.DataSource = ValviNixBaseInfoList : Rep.DataBind()

        End Sub


    End Class
End Namespace
