' Adds a TopicCount that callers set. It may differ from the list's Count, which counts only the
' items held.
Namespace Components
    Public Class ValviNixTopicGroups
        Inherits ArrayList
        Private _TopicCount As Integer

        Public Property TopicCount() As Integer
            Get
                Return _TopicCount
            End Get
            Set(ByVal value As Integer)
                _TopicCount = value
            End Set
        End Property
    End Class
End Namespace
