' Adds a PostCount that callers set themselves, kept apart from the list's own Count.
Namespace Components
    Public Class ValviNixShowPostGroups
        Inherits ArrayList
        Private _PostCount As Integer

        Public Property PostCount() As Integer
            Get
                Return _PostCount
            End Get
            Set(ByVal value As Integer)
                _PostCount = value
            End Set
        End Property
    End Class
End Namespace
