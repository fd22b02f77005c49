' Holds one forum navigation entry: its ID, name and parent ID. Each is kept in a private field
' behind a plain get/set property that does no checking.
Namespace Components

    Public Class ValviNixForumNav
#Region "Private member variables"
        Private _ForumID As Integer
        Private _ForumName As String
        Private _ParentID As Integer

#End Region

#Region "Class property definitions"

#Region "Define Get Property Procedures"
        Public Property ForumID() As Integer
            Get
                Return _ForumID
            End Get
            Set(ByVal value As Integer)
                _ForumID = value
            End Set
        End Property


        Public Property ForumName() As String
            Get
                Return _ForumName
            End Get
            Set(ByVal value As String)
                _ForumName = value
            End Set
        End Property


        ''' <summary>
        ''' ParentID is stored as given. Nothing here checks that it matches an existing ForumID,
        ''' and an unset value reads as 0.
        ''' </summary>
        Public Property ParentID() As Integer
            Get
                Return _ParentID
            End Get
            Set(ByVal value As Integer)
                _ParentID = value
            End Set
        End Property
#End Region

#End Region

    End Class

End Namespace
