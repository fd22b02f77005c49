' Holds the header of one vote on top of an ArrayList whose items callers add. The header covers
' its ID, content, type, lock state, voter count, time-out, and post count, money and experience
' values. Every property stores its value as given.
Namespace Components

    Public Class ValviNixVote
        Inherits ArrayList
        ''' <summary>
        ''' VoteID is stored as given; nothing here ties it to the items in the list.
        ''' </summary>
        Private _VoteID As Integer
        ''' <summary>
        ''' VoteCount here is a String, while ValviNixVoteItem.VoteCount is an Integer. Do not
        ''' assume the two share a type.
        ''' </summary>
        Private _VoteContent, _VoteCount As String
        ''' <summary>
        ''' VoteType and IsLocked are Byte and hold 0 to 255. IsLocked is a number, not a Boolean.
        ''' </summary>
        Private _VoteType, _IsLocked As Byte
        ''' <summary>
        ''' VoterCount is set by callers and is separate from both the list's Count and the String
        ''' VoteCount.
        ''' </summary>
        Private _VoterCount As Integer
        ''' <summary>
        ''' An unset TimeOut reads as Date.MinValue; nothing here compares it with the current time.
        ''' </summary>
        Private _TimeOut As Date
        ''' <summary>
        ''' PostCount, UserMoney and UserExperience are plain Integers with no range check; unset,
        ''' they read as 0.
        ''' </summary>
        Private _PostCount As Integer
        Private _UserMoney As Integer
        Private _UserExperience As Integer

#Region "Class property definitions"

#Region "Define Get Property Procedures"
        Public Property VoteID() As Integer
            Get
                Return _VoteID
            End Get
            Set(ByVal Value As Integer)
                _VoteID = Value
            End Set
        End Property
        ''' <summary>
        ''' VoteContent is kept as one raw string; nothing here splits it into items.
        ''' </summary>
        Public Property VoteContent() As String
            Get
                Return _VoteContent
            End Get
            Set(ByVal Value As String)
                _VoteContent = Value
            End Set
        End Property
        Public Property VoteCount() As String
            Get
                Return _VoteCount
            End Get
            Set(ByVal Value As String)
                _VoteCount = Value
            End Set
        End Property

        Public Property VoteType() As Byte
            Get
                Return _VoteType
            End Get
            Set(ByVal Value As Byte)
                _VoteType = Value
            End Set
        End Property
        Public Property IsLocked() As Byte
            Get
                Return _IsLocked
            End Get
            Set(ByVal Value As Byte)
                _IsLocked = Value
            End Set
        End Property
        Public Property VoterCount() As Integer
            Get
                Return _VoterCount
            End Get
            Set(ByVal Value As Integer)
                _VoterCount = Value
            End Set
        End Property
        Public Property TimeOut() As Date
            Get
                Return _TimeOut
            End Get
            Set(ByVal Value As Date)
                _TimeOut = Value
            End Set
        End Property
        Public Property PostCount() As Integer
            Get
                Return _PostCount
            End Get
            Set(ByVal Value As Integer)
                _PostCount = Value
            End Set
        End Property
        Public Property UserMoney() As Integer
            Get
                Return _UserMoney
            End Get
            Set(ByVal value As Integer)
                _UserMoney = value
            End Set
        End Property
        Public Property UserExperience() As Integer
            Get
                Return _UserExperience
            End Get
            Set(ByVal value As Integer)
                _UserExperience = value
            End Set
        End Property

#End Region
#End Region
    End Class
End Namespace
