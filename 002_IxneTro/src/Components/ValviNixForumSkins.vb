' An ArrayList subclass that adds no members, so its items are untyped objects.
Namespace Components
    Public Class ValviNixForumSkins
        Inherits ArrayList
    End Class
End Namespace
