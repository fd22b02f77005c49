Namespace Components
    ''' <summary>
    ''' Plain holder for a posting action's values and flags. No property checks or derives
    ''' anything.
    ''' </summary>
    Public Class ValviNixPostings
        Private _Action As String
        ''' <summary>
        ''' The three IDs share one declaration, and each is an Integer that starts at 0, so an ID
        ''' that was never set reads 0 and cannot be told apart from one set to 0.
        ''' </summary>
        Private _ForumID, _TopicID, _PostID As Integer
        ''' <summary>
        ''' UserMoney and UserExperience hold whole Integer values from -2147483648 to 2147483647,
        ''' and negative values are kept as given.
        ''' </summary>
        Private _UserMoney, _UserExperience As Integer
        ''' <summary>
        ''' UserName, Operater and SucMsg start as Nothing until they are set, so code that reads
        ''' them must handle Nothing.
        ''' </summary>
        Private _UserName, _Operater, _SucMsg As String
        ''' <summary>
        ''' TopicMode is Byte, 0 to 255. A larger value throws OverflowException on assignment.
        ''' </summary>
        Private _TopicMode As Byte
        ''' <summary>
        ''' _SendSms starts False because Boolean fields default to False, and it changes only
        ''' through the SendSms setter.
        ''' </summary>
        Private _SendSms As Boolean
        ''' <summary>
        ''' _TopTopicList starts False and is separate from the three Can flags, so setting it does
        ''' not change them and they do not change it.
        ''' </summary>
        Private _TopTopicList As Boolean
        ''' <summary>
        ''' _TopForumID starts as Nothing, and because it is a String it can hold any text,
        ''' including text that is not a number.
        ''' </summary>
        Private _TopForumID As String
        ''' <summary>
        ''' The three Can flags read as False unless a caller sets them.
        ''' </summary>
        Private _CanTopTopic As Boolean = False
        ''' <summary>
        ''' Each flag is independent. Setting one does not set or clear the others.
        ''' </summary>
        Private _CanZTopTopic As Boolean = False
        Private _CanQTopTopic As Boolean = False

        Public Property Action() As String
            Get
                Return _Action
            End Get
            Set(ByVal value As String)
                ' Action is stored exactly as given, with no trimming or case folding, so any
                ' later comparison depends on the exact text the caller supplied.
                _Action = value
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
        Public Property TopicID() As Integer
            Get
                Return _TopicID
            End Get
            Set(ByVal value As Integer)
                _TopicID = value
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
        Public Property UserMoney() As Integer
            Get
                Return _UserMoney
            End Get
            Set(ByVal value As Integer)
                ' The setter replaces the previous amount outright rather than adding to it.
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

        Public Property UserName() As String
            Get
                Return _UserName
            End Get
            Set(ByVal value As String)
                _UserName = value
            End Set
        End Property
        Public Property Operater() As String
            Get
                Return _Operater
            End Get
            Set(ByVal value As String)
                _Operater = value
            End Set
        End Property
        Public Property SucMsg() As String
            Get
                Return _SucMsg
            End Get
            Set(ByVal value As String)
                _SucMsg = value
            End Set
        End Property
        Public Property TopicMode() As Byte
            Get
                Return _TopicMode
            End Get
            Set(ByVal value As Byte)
                ' The setter takes a Byte, so any wider value passed in must first be narrowed to
                ' 0 to 255, and that conversion happens at the call site, not here.
                _TopicMode = value
            End Set
        End Property
        Public Property SendSms() As Boolean
            Get
                Return _SendSms
            End Get
            Set(ByVal value As Boolean)
                _SendSms = value
            End Set
        End Property
        Public Property TopTopicList() As Boolean
            Get
                Return _TopTopicList
            End Get
            Set(ByVal value As Boolean)
                _TopTopicList = value
            End Set
        End Property
        ''' <summary>
        ''' TopForumID is a String, unlike ForumID, which is an Integer. The two are not kept in
        ''' step.
        ''' </summary>
        Public Property TopForumID() As String
            Get
                Return _TopForumID
            End Get
            Set(ByVal value As String)
                ' Stores the text as given and leaves ForumID untouched.
                _TopForumID = value
            End Set
        End Property
        Public Property CanTopTopic() As Boolean
            Get
                Return _CanTopTopic
            End Get
            Set(ByVal value As Boolean)
                ' Setting CanTopTopic affects only this flag, and TopTopicList keeps its own
                ' value.
                _CanTopTopic = value
            End Set
        End Property
        Public Property CanZTopTopic() As Boolean
            Get
                Return _CanZTopTopic
            End Get
            Set(ByVal value As Boolean)
                _CanZTopTopic = value
            End Set
        End Property
        Public Property CanQTopTopic() As Boolean
            Get
                Return _CanQTopTopic
            End Get
            Set(ByVal value As Boolean)
                ' CanQTopTopic, like the other two Can flags, keeps the False from its initializer
                ' until this setter runs.
                _CanQTopTopic = value
            End Set
        End Property
    End Class
End Namespace
