' Loads a skin template, finds the Repeater whose ID is ControlName, and binds it to a single vote
' object. Child creation waits for ForumConfig; in the post view, the config and data are set
' together before that step can run.
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports IxneTro.Components
Imports IxneTro.ValviNixCheck

Namespace Controls
    Public Class ValviNixShowVote
        Inherits System.Web.UI.Control
        Implements System.Web.UI.INamingContainer
        Private _Template As String
        Private _ControlName As String
        Private _DataSource As ValviNixVote
        ''' <summary>
        ''' Each instance holds its own forum configuration.
        ''' </summary>
        Private _ForumConfig As ValviNixCheck.ForumConfig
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
        Public WriteOnly Property DataSource() As ValviNixVote
            Set(ByVal Value As ValviNixVote)
                _DataSource = Value
            End Set
        End Property
        Public WriteOnly Property ForumConfig() As ValviNixCheck.ForumConfig
            Set(ByVal Value As ValviNixCheck.ForumConfig)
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
            ' Overwrites _Template with the skin-prefixed path. The skin's Template value and the
            ' template name are joined with no separator.
            _Template = _ForumConfig.ValviNixSkin.Template & _Template
            Dim MyForum As Control = CType(Page, System.Web.UI.TemplateControl).LoadControl(_Template)
            InitializeTemplate(MyForum)
            Controls.Add(MyForum)
        End Sub

        ''' <summary>
        ''' The vote object itself becomes the repeater's DataSource, so it must be enumerable for
        ''' the repeater to accept it. ControlName must match a Repeater ID in the template, or the
        ''' assignment fails.
        ''' </summary>
        Private Sub InitializeTemplate(ByVal Ctl As Control)
            Dim ItemList As System.Web.UI.WebControls.Repeater
            ItemList = CType(Ctl.FindControl(_ControlName), System.Web.UI.WebControls.Repeater)
            ItemList.DataSource = _DataSource
            ItemList.DataBind()
        End Sub

    End Class
End Namespace
