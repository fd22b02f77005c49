' Holds one row of a topic listing. Most properties store a value as given. The default indexed
' LastPostInfo setter, however, splits a packed string and fills three derived fields at once: the
' last poster, the last post time and a query string for the last reply. These are read back
' through LastPostInfo_Author, LastPostInfo_Date and LastPostInfo_LastUrl, so LastPostInfo must be
' set before any of them is read.
Namespace Components
    Public Class ValviNixTopicList
        Private _TopicID As Integer
        Private _Title As String
        ''' <summary>
        ''' All three are Integer, because VB gives every name in a comma list the type after As.
        ''' The same holds for the Byte, Boolean and String lines below.
        ''' </summary>
        Private _ForumID, _VoteID, _PostID As Integer
        Private _ReplyCount As Integer
        Private _TopicAuthor As String
        Private _PublicTime As Date
        Private _ReadCount As Integer
        Private _Expression As String
        Private _VoteCount As Integer
        ''' <summary>
        ''' TopicType, TopicScore and IsTop are Byte and hold 0 to 255, while IsLocked below is an
        ''' Integer. IsTop is a number, not a Boolean.
        ''' </summary>
        Private _TopicType, _TopicScore, _IsTop As Byte
        Private _IsLocked As Integer
        Private _IsBest, _IsVote As Boolean
        ''' <summary>
        ''' _IsPassed starts True while every other Boolean starts False, so a new row counts as
        ''' passed until told otherwise.
        ''' </summary>
        Private _IsPassed As Boolean = True
        Private _TopicMode As Byte
        Private _TopicPic, _PageList As String
        ''' <summary>
        ''' _LastPostInfo stays Nothing until the LastPostInfo setter runs, so the indexed getter
        ''' throws before then.
        ''' </summary>
        Private _LastPostInfo() As String
        Private _LastPostInfo_Author As String
        Private _LastPostInfo_Date As String
        Private _LastPostInfo_LastUrl As String
        Private _PostTable As String

        Public Property TopicID() As Integer
            Get
                Return _TopicID
            End Get
            Set(ByVal value As Integer)
                _TopicID = value
            End Set
        End Property
        Public Property Title() As String
            Get
                Return _Title
            End Get
            Set(ByVal value As String)
                _Title = value
            End Set
        End Property
        Public Property ForumID() As Integer
            Get
                Return _ForumID
            End Get
            Set(ByVal value As Integer)
                _ForumID = value
            End Set
        End Property
        Public Property ReplyCount() As Integer
            Get
                Return _ReplyCount
            End Get
            Set(ByVal value As Integer)
                _ReplyCount = value
            End Set
        End Property
        Public Property TopicAuthor() As String
            Get
                Return _TopicAuthor
            End Get
            Set(ByVal value As String)
                _TopicAuthor = value
            End Set
        End Property
        Public Property PublicTime() As Date
            Get
                Return _PublicTime
            End Get
            Set(ByVal value As Date)
                _PublicTime = value
            End Set
        End Property
        Public Property ReadCount() As Integer
            Get
                Return _ReadCount
            End Get
            Set(ByVal value As Integer)
                _ReadCount = value
            End Set
        End Property
        Public Property Expression() As String
            Get
                Return _Expression
            End Get
            Set(ByVal value As String)
                _Expression = value
            End Set
        End Property
        Public Property VoteCount() As Integer
            Get
                Return _VoteCount
            End Get
            Set(ByVal value As Integer)
                _VoteCount = value
            End Set
        End Property
        Public Property TopicType() As Byte
            Get
                Return _TopicType
            End Get
            Set(ByVal value As Byte)
                _TopicType = value
            End Set
        End Property
        Public Property TopicScore() As Byte
            Get
                Return _TopicScore
            End Get
            Set(ByVal value As Byte)
                _TopicScore = value
            End Set
        End Property
        Public Property IsTop() As Byte
            Get
                Return _IsTop
            End Get
            Set(ByVal value As Byte)
                _IsTop = value
            End Set
        End Property
        Public Property IsLocked() As Integer
            Get
                Return _IsLocked
            End Get
            Set(ByVal value As Integer)
                _IsLocked = value
            End Set
        End Property
        Public Property IsBest() As Boolean
            Get
                Return _IsBest
            End Get
            Set(ByVal value As Boolean)
                _IsBest = value
            End Set
        End Property

        Public Property IsVote() As Boolean
            Get
                Return _IsVote
            End Get
            Set(ByVal value As Boolean)
                _IsVote = value
            End Set
        End Property

        Public Property IsPassed() As Boolean
            Get
                Return _IsPassed
            End Get
            Set(ByVal value As Boolean)
                _IsPassed = value
            End Set
        End Property

        Public Property TopicPic() As String
            Get
                Return _TopicPic
            End Get
            Set(ByVal value As String)
                _TopicPic = value
            End Set
        End Property
        Public Property PageList() As String
            Get
                Return _PageList
            End Get
            Set(ByVal value As String)
                _PageList = value
            End Set
        End Property
        ''' <summary>
        ''' This is the class's default property, so row(i) reads piece i of the last split. The
        ''' setter ignores its index: row(0) = text and row(5) = text both replace the whole array.
        ''' </summary>
        Default Public Property LastPostInfo(ByVal I As Integer) As String
            Get
                Return _LastPostInfo(I)
            End Get
            Set(ByVal value As String)
                ' Split from Microsoft.VisualBasic treats the two-character text |$ as one
                ' delimiter. For example, bob|$a|$7|$b|$42|$99|$t splits into seven pieces: bob at
                ' index 0, 7 at 2, 42 at 4, 99 at 5 and t at 6.
                _LastPostInfo = Split(value, "|$")
                _LastPostInfo_Author = _LastPostInfo(0)
                ' Index 6 is read, so the packed string needs at least seven pieces. With fewer,
                ' IndexOutOfRangeException is raised here, after _LastPostInfo has already been
                ' replaced.
                _LastPostInfo_Date = _LastPostInfo(6)
                ' Pieces 2, 4 and 5 form the query string; the example above gives
                ' ForumID=7&TopicID=42&ReplyID=99. Pieces 1 and 3 feed no derived field but stay
                ' readable through the indexed getter.
                _LastPostInfo_LastUrl = "ForumID=" & _LastPostInfo(2) & "&TopicID=" & _LastPostInfo(4) & "&ReplyID=" & _LastPostInfo(5)
            End Set
        End Property
        Public ReadOnly Property LastPostInfo_Author() As String
            Get
                LastPostInfo_Author = _LastPostInfo_Author
            End Get
        End Property
        ''' <summary>
        ''' Unlike the author and URL, the date has a setter, so a caller can overwrite it after
        ''' LastPostInfo has filled it. The next LastPostInfo set replaces it again.
        ''' </summary>
        Public Property LastPostInfo_Date() As String
            Get
                LastPostInfo_Date = _LastPostInfo_Date
            End Get
            Set(ByVal value As String)
                _LastPostInfo_Date = value
            End Set
        End Property
        Public ReadOnly Property LastPostInfo_LastUrl() As String
            Get
                LastPostInfo_LastUrl = _LastPostInfo_LastUrl
            End Get
        End Property
        Public Property TopicMode() As Byte
            Get
                Return _TopicMode
            End Get
            Set(ByVal value As Byte)
                _TopicMode = value
            End Set
        End Property
        ''' <summary>
        ''' PostTable is a plain string stored as given; nothing here checks its content.
        ''' </summary>
        Public Property PostTable() As String
            Get
                Return _PostTable
            End Get
            Set(ByVal value As String)
                _PostTable = value
            End Set
        End Property
        Public Property VoteID() As Integer
            Get
                Return _VoteID
            End Get
            Set(ByVal value As Integer)
                _VoteID = value
            End Set
        End Property
        Public Property PostID() As Integer
            Get
                Return _PostID
            End Get
            Set(ByVal value As Integer)
                _PostID = value
            End Set
        End Property

    End Class

End Namespace
