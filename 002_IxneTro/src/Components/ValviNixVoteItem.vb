' Holds one choice of a vote: its position, text, tally and type, each passed straight through a
' get/set property.
Namespace Components
    Public Class ValviNixVoteItem
        ''' <summary>
        ''' ItemIndex is stored as given; nothing here keeps indexes unique or in order within a
        ''' vote.
        ''' </summary>
        Private _ItemIndex As Integer
        Private _VoteItem As String
        Private _VoteCount As Integer
        Private _VoteType As String

        Public Property ItemIndex() As Integer
            Get
                Return _ItemIndex
            End Get
            Set(ByVal value As Integer)
                _ItemIndex = value
            End Set
        End Property

        Public Property VoteItem() As String
            Get
                Return _VoteItem
            End Get
            Set(ByVal value As String)
                _VoteItem = value
            End Set
        End Property

        ''' <summary>
        ''' VoteCount is an Integer tally with no lower bound, so nothing here stops it from going
        ''' below 0.
        ''' </summary>
        Public Property VoteCount() As Integer
            Get
                Return _VoteCount
            End Get
            Set(ByVal value As Integer)
                _VoteCount = value
            End Set
        End Property

        ''' <summary>
        ''' VoteType is a String here but a Byte on ValviNixVote. Any conversion between them is
        ''' left to the caller.
        ''' </summary>
        Public Property VoteType() As String
            Get
                Return _VoteType
            End Get
            Set(ByVal value As String)
                _VoteType = value
            End Set
        End Property

    End Class
End Namespace
