Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports IxneTro.Components
Imports IxneTro.ValviNixCheck

Namespace Controls
    ''' <summary>
    ''' Naming container for the ValviNixMoveTopic template, so IDs inside it are scoped to this
    ''' item.
    ''' </summary>
    Public Class ValviNixItem
        Inherits System.Web.UI.Control
        Implements System.Web.UI.INamingContainer

    End Class
End Namespace
