' An ArrayList subclass with no members of its own, so its items are untyped.
Namespace Components
    Public Class ValviNixForumNavs
        Inherits ArrayList
    End Class
End Namespace
