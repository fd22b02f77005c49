Namespace Components

    ''' <summary>
    ''' The counts and the last post of one board ("|$" fields of ValviNixForum.LastPostInfo), read
    ''' apart from the cached board list.
    ''' </summary>
    Public Class ValviNixForumLastPost

#Region "Private member variables"
        ''' <summary>
        ''' The three counts are plain Integers with no range checks. Each reads 0, the Integer
        ''' default, until the data layer assigns it.
        ''' </summary>
        Private _TodayPost As Integer
        Private _TotalPost As Integer
        Private _TotalTopic As Integer
        ''' <summary>
        ''' Stays Nothing until the setter runs. The getter hands back the stored array itself, so
        ''' callers that index it must test for Nothing first, and changes to its elements are seen
        ''' by every holder of this object.
        ''' </summary>
        Private _LastPostInfo As String()
#End Region

#Region "Class property definitions"
        Public Property TodayPost() As Integer
            Get
                Return _TodayPost
            End Get
            Set(ByVal value As Integer)
                _TodayPost = value
            End Set
        End Property
        Public Property TotalPost() As Integer
            Get
                Return _TotalPost
            End Get
            Set(ByVal value As Integer)
                _TotalPost = value
            End Set
        End Property
        Public Property TotalTopic() As Integer
            Get
                Return _TotalTopic
            End Get
            Set(ByVal value As Integer)
                _TotalTopic = value
            End Set
        End Property
        Public Property LastPostInfo() As String()
            Get
                Return _LastPostInfo
            End Get
            Set(ByVal value As String())
                _LastPostInfo = value
            End Set
        End Property
#End Region

    End Class

End Namespace
