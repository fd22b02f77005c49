' Adds a FriendCount that callers set themselves; it is not tied to the list's own Count.
Namespace Components
    Public Class ValviNixFriends
        Inherits ArrayList
#Region "Visual Basic Template"
        Private _FriendCount As Integer

        Public Property FriendCount() As Integer
            Get
                Return _FriendCount
            End Get
            Set(ByVal value As Integer)
                _FriendCount = value
            End Set
        End Property
#End Region
    End Class
End Namespace
