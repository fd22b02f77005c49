' Adds nothing to ArrayList, so its items are untyped objects.
Namespace Components
    Public Class ValviNixJumpForums
        Inherits ArrayList
    End Class
End Namespace
