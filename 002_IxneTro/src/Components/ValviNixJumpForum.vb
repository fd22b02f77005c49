Namespace Components
    ''' <summary>
    ''' One entry of a forum jump list.
    ''' </summary>
    Public Class ValviNixJumpForum
#Region "Private member variables"
        ''' <summary>
        ''' _ForumID starts at 0 until ForumID is set, so an entry that was never filled in reads 0
        ''' rather than failing.
        ''' </summary>
        Private _ForumID As Integer
        ''' <summary>
        ''' _ForumName stays Nothing until it is assigned, so code that reads ForumName on a fresh
        ''' entry gets Nothing and has to allow for it.
        ''' </summary>
        Private _ForumName As String
        ''' <summary>
        ''' _ForumDepth starts at 0, and the setter keeps a negative depth as given because it does
        ''' not reject it.
        ''' </summary>
        Private _ForumDepth As Short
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
        ''' Short holds -32768 to 32767. Assigning a value outside that range throws
        ''' OverflowException.
        ''' </summary>
        Public Property ForumDepth() As Short
            Get
                Return _ForumDepth
            End Get
            Set(ByVal value As Short)
                ' Stores the depth unchanged, and nothing here ties the depth to ForumID or
                ' ForumName.
                _ForumDepth = value
            End Set
        End Property
#End Region
#End Region
    End Class
End Namespace
