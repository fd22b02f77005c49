Imports IxneTro.Components 
Imports IxneTro.Components.DataProvider
Imports IxneTro.Components.Utils

Namespace Controls
    '=================================================================
    '定义 类 'ValviNixControls'
    '=================================================================
    Public Class ValviNixControls
        Inherits System.Web.UI.Control
        Implements System.Web.UI.INamingContainer

        ''' <summary>
        ''' _ControlName holds the IDs of the controls inside the template that receive the config.
        ''' </summary>
        Private _Template As String, _ControlName As String()
        Private _ForumConfig As IxneTro.ValviNixCheck.ForumConfig
        Public Property Template() As String
            Get
                Template = _Template
            End Get
            Set(ByVal Value As String)
                _Template = Value
            End Set
        End Property

        Public WriteOnly Property ControlName() As String
            Set(ByVal Value As String)
                ' Splits on the null character and on commas, so "Nav,Online" gives two IDs;
                ' spaces are kept, so "Nav, Online" yields " Online" as the second ID.
                _ControlName = Value.Split(New Char() {CChar(Nothing), CChar(",")})
            End Set
        End Property

        Public WriteOnly Property ForumConfig() As IxneTro.ValviNixCheck.ForumConfig
            Set(ByVal Value As IxneTro.ValviNixCheck.ForumConfig)
                _ForumConfig = Value
            End Set
        End Property
        Protected Overrides Sub CreateChildControls()

            '将模板装入一个临时控件
            Dim Ctl As System.Web.UI.Control

            ' The template path is always relative to the skin's template folder, so ForumConfig
            ' must be set before the child controls are built.
            Ctl = Page.LoadControl(_ForumConfig.ValviNixSkin.Template & _Template)

            '对该控件进行初始化
            InitializeTemplate(Ctl)

            '加入到控件集合
            Me.Controls.Add(Ctl)


        End Sub

        Private Sub InitializeTemplate(ByVal Ctl As System.Web.UI.Control)

            ' Late-bound: each named control must expose Visible and ForumConfig members, and an
            ' ID not found in the template leaves Rep as Nothing, so the next line throws.
            Dim Rep As Object
            Dim I As Integer
            For I = 0 To _ControlName.Length - 1
                Rep = CType(Ctl.FindControl(_ControlName(I)), Object)
                Rep.Visible = True
                Rep.ForumConfig = _ForumConfig
            Next

        End Sub


    End Class
End Namespace
