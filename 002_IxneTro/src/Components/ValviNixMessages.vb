' An ArrayList subclass with no members of its own, holding untyped items.
Namespace Components
    Public Class ValviNixMessages
        Inherits ArrayList
    End Class
End Namespace
