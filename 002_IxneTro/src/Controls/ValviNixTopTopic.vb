Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports IxneTro.Components
Imports IxneTro.ValviNixCheck

Namespace Controls
    ''' <summary>
    ''' The pin form of the topic administration: its ValviNixItem template holds the check box
    ''' IsZTop (pin site-wide), shown only with CanZTopTopic; after it come the boards that may be
    ''' chosen, posted as ForumID: this board with CanTopTopic, every board with CanQTopTopic.
    ''' </summary>
    <ParseChildren(True)> _
    Public Class ValviNixTopTopic
        Inherits System.Web.UI.Control
        Implements System.Web.UI.INamingContainer
        Private _ValviNixItem As ITemplate = Nothing
        Private _ForumConfig As ForumConfig
        Private _CanTopTopic, _CanZTopTopic, _CanQTopTopic As Boolean

        <TemplateContainer(GetType(IxneTro.Controls.ValviNixItem))> _
        Public Property ValviNixItem() As System.Web.UI.ITemplate
            Get
                Return _ValviNixItem
            End Get
            Set(ByVal Value As System.Web.UI.ITemplate)
                _ValviNixItem = Value
            End Set
        End Property

        Public WriteOnly Property ForumConfig() As ForumConfig
            Set(ByVal Value As ForumConfig)
                _ForumConfig = Value
            End Set
        End Property

        Public WriteOnly Property CanTopTopic() As Boolean
            Set(ByVal Value As Boolean)
                _CanTopTopic = Value
            End Set
        End Property

        Public WriteOnly Property CanZTopTopic() As Boolean
            Set(ByVal Value As Boolean)
                _CanZTopTopic = Value
            End Set
        End Property

        Public WriteOnly Property CanQTopTopic() As Boolean
            Set(ByVal Value As Boolean)
                _CanQTopTopic = Value
            End Set
        End Property

        Protected Overrides Sub CreateChildControls()
            If Not (Me.ValviNixItem Is Nothing) Then
                Controls.Clear()
                Dim MyValviNixItem As System.Web.UI.Control = New IxneTro.Controls.ValviNixItem
                Me.ValviNixItem.InstantiateIn(MyValviNixItem)
                Controls.Add(MyValviNixItem)
            End If
        End Sub

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            Me.EnsureChildControls()
            Dim IsZTop As Control = Me.FindControl("IsZTop")
            If Not IsZTop Is Nothing Then IsZTop.Visible = _CanZTopTopic
            MyBase.Render(writer)
            If _ForumConfig Is Nothing Then Exit Sub
            For Each Forum As ValviNixForum In _ForumConfig.IIxneTroData.GetAllForum()
                If _CanQTopTopic Or (_CanTopTopic And Forum.ForumID = _ForumConfig.ForumID) Then
                    writer.Write("<input type=checkbox name=ForumID value=" & Forum.ForumID & IIf(Forum.ForumID = _ForumConfig.ForumID, " checked", "") & ">" & HttpUtility.HtmlEncode(Forum.ForumName) & "<br>")
                End If
            Next
        End Sub

    End Class
End Namespace
