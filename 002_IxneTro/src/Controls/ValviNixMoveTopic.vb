' Hosts a template given in markup and instantiates it inside a ValviNixItem container. The
' children are built before any data binding, so binding expressions inside the template get
' evaluated.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports IxneTro.Components
Imports IxneTro.ValviNixCheck

Namespace Controls
    ''' <summary>
    ''' With ParseChildren(True), inner markup is parsed as properties, so the ValviNixItem template
    ''' is given in markup.
    ''' </summary>
    <ParseChildren(True)> _
    Public Class ValviNixMoveTopic
        Inherits System.Web.UI.Control
        Implements System.Web.UI.INamingContainer
        Private _ValviNixItem As ITemplate = Nothing

        <TemplateContainer(GetType(IxneTro.Controls.ValviNixItem))> _
        Public Property ValviNixItem() As System.Web.UI.ITemplate
            Get
                Return _ValviNixItem
            End Get
            Set(ByVal Value As System.Web.UI.ITemplate)
                _ValviNixItem = Value
            End Set
        End Property

        Public Overloads Overrides Sub DataBind()
            ' Without this, DataBind could run before the template instance exists, and its
            ' expressions would never be bound.
            Me.EnsureChildControls()
            MyBase.DataBind()
        End Sub

        Protected Overrides Sub CreateChildControls()
            If Not (Me.ValviNixItem Is Nothing) Then
                ' Clearing first keeps a repeated child creation from adding a second copy of the
                ' template. With no template, the control has no children at all.
                Controls.Clear()
                Dim MyValviNixItem As System.Web.UI.Control = New IxneTro.Controls.ValviNixItem
                Me.ValviNixItem.InstantiateIn(MyValviNixItem)
                Controls.Add(MyValviNixItem)
            End If
        End Sub

    End Class
End Namespace
