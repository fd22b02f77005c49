' Loads a skin template, finds the Repeater named by ControlName inside it, and binds it to the
' topic groups given as DataSource. Child creation waits for ForumConfig, and binding happens
' during that step, so DataSource and ControlName must be in place by then.
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports IxneTro.Components
Imports IxneTro.ValviNixCheck

Namespace Controls
    Public Class ValviNixQueryResult
        Inherits System.Web.UI.Control
        Implements System.Web.UI.INamingContainer
        Private _Template As String
        Private _ControlName As String
        ''' <summary>
        ''' Holds the forum configuration set on this instance.
        ''' </summary>
        Private _ForumConfig As ForumConfig
        ''' <summary>
        ''' Bound to the repeater as soon as children are created; a value set afterwards is not
        ''' picked up unless the children are rebuilt.
        ''' </summary>
        Private _DataSource As ValviNixTopicGroups

        Public Property Template() As String
            Get
                Return _Template
            End Get
            Set(ByVal Value As String)
                _Template = Value
            End Set
        End Property

        Public Property ControlName() As String
            Get
                Return _ControlName
            End Get
            Set(ByVal Value As String)
                _ControlName = Value
            End Set
        End Property

        Public WriteOnly Property ForumConfig() As ForumConfig
            Set(ByVal Value As ForumConfig)
                _ForumConfig = Value
            End Set
        End Property

        Public WriteOnly Property DataSource() As ValviNixTopicGroups
            Set(ByVal Value As ValviNixTopicGroups)
                _DataSource = Value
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
            ' Unlike the post-control and vote classes, the combined path stays local here, so
            ' _Template and the Template getter keep the value as set.
            Dim MyForum As Control = CType(Page, System.Web.UI.TemplateControl).LoadControl(_ForumConfig.ValviNixSkin.Template & _Template)
            InitializeTemplate(MyForum)
            Controls.Add(MyForum)
        End Sub

        Private Sub InitializeTemplate(ByVal Ctl As Control)
            Dim ItemList As System.Web.UI.WebControls.Repeater
            ' ControlName must match a Repeater's ID in the template. Otherwise CType yields
            ' Nothing or throws, and the DataSource assignment fails.
            ItemList = CType(Ctl.FindControl(_ControlName), System.Web.UI.WebControls.Repeater)
            ItemList.DataSource = _DataSource
            ItemList.DataBind()
        End Sub
    End Class
End Namespace
