Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports IxneTro.Components
Imports IxneTro.ValviNixCheck

Namespace Controls
    ''' <summary>
    ''' Loads a search template from the skin. The controls in that template do all the work.
    ''' </summary>
    Public Class ValviNixSearch
        Inherits System.Web.UI.Control
        Implements System.Web.UI.INamingContainer
        Private _Template As String
        Private _ControlName As String
        ''' <summary>
        ''' Each instance reads the value set on it.
        ''' </summary>
        Private _ForumConfig As ForumConfig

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

        Public WriteOnly Property ForumConfig() As ForumConfig
            Set(ByVal Value As ForumConfig)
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
            Dim MyForum As Control = CType(Page, System.Web.UI.TemplateControl).LoadControl(_ForumConfig.ValviNixSkin.Template & _Template)
            InitializeTemplate(MyForum)
            Controls.Add(MyForum)
        End Sub

        ''' <summary>
        ''' Empty, so the template is added exactly as loaded.
        ''' </summary>
        Private Sub InitializeTemplate(ByVal Ctl As Control)
        End Sub
    End Class
End Namespace
