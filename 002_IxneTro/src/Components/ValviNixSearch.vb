' Holds the parameters of one search or listing request: three Byte type flags, a keyword, date,
' forum and list strings, paging values, two hot-topic numbers and a user name. Every property
' stores its value as given. Range checks and parsing happen where the values are used.
Namespace Components

    Public Class ValviNixSearch

#Region "Private member variables"
        ''' <summary>
        ''' These three are Byte, so each holds only 0 to 255. A larger value fails in the caller's
        ''' conversion to Byte.
        ''' </summary>
        Private _sType, _pSearch, _nSearch As Byte
        Private _SearchDate, _ValviNixLists As String
        Private _CurrentPage, _PageSize, _MaxList As Integer
        Private _Keyword, _SearchForum As String
        Private _HotTopicView, _HotTopicDay As Integer
        ''' <summary>
        ''' _s starts at 1 while every other number starts at 0, so a new object reports s as 1
        ''' until a caller changes it.
        ''' </summary>
        Private _s As Byte = 1
        Private _UserName As String
#End Region

#Region "Class property definitions"

#Region "Define Get Property Procedures"
        Public Property sType() As Byte
            Get
                Return _sType
            End Get
            Set(ByVal Value As Byte)
                _sType = Value
            End Set
        End Property


        Public Property pSearch() As Byte
            Get
                Return _pSearch
            End Get
            Set(ByVal Value As Byte)
                _pSearch = Value
            End Set
        End Property


        Public Property nSearch() As Byte
            Get
                Return _nSearch
            End Get
            Set(ByVal Value As Byte)
                _nSearch = Value
            End Set
        End Property


        ''' <summary>
        ''' SearchDate, SearchForum and ValviNixLists are raw strings. Any parsing happens wherever
        ''' they are consumed.
        ''' </summary>
        Public Property SearchDate() As String
            Get
                Return _SearchDate
            End Get
            Set(ByVal Value As String)
                _SearchDate = Value
            End Set
        End Property


        Public Property ValviNixLists() As String
            Get
                Return _ValviNixLists
            End Get
            Set(ByVal Value As String)
                _ValviNixLists = Value
            End Set
        End Property

        ''' <summary>
        ''' CurrentPage, PageSize and MaxList accept any Integer, including 0 or negatives. Nothing
        ''' here keeps CurrentPage within a page count or PageSize above zero.
        ''' </summary>
        Public Property CurrentPage() As Integer
            Get
                Return _CurrentPage
            End Get
            Set(ByVal Value As Integer)
                _CurrentPage = Value
            End Set
        End Property
        Public Property PageSize() As Integer
            Get
                Return _PageSize
            End Get
            Set(ByVal Value As Integer)
                _PageSize = Value
            End Set
        End Property
        Public Property MaxList() As Integer
            Get
                Return _MaxList
            End Get
            Set(ByVal Value As Integer)
                _MaxList = Value
            End Set
        End Property
        ''' <summary>
        ''' The keyword is stored as given, without trimming or escaping, so any cleaning is left to
        ''' the code that consumes it.
        ''' </summary>
        Public Property KeyWord() As String
            Get
                Return _Keyword
            End Get
            Set(ByVal Value As String)
                _Keyword = Value
            End Set
        End Property
        Public Property SearchForum() As String
            Get
                Return _SearchForum
            End Get
            Set(ByVal Value As String)
                _SearchForum = Value
            End Set
        End Property
        ''' <summary>
        ''' HotTopicView and HotTopicDay are plain Integers with no range check; unset, both read as
        ''' 0.
        ''' </summary>
        Public Property HotTopicView() As Integer
            Get
                Return _HotTopicView
            End Get
            Set(ByVal value As Integer)
                _HotTopicView = value
            End Set
        End Property
        Public Property HotTopicDay() As Integer
            Get
                Return _HotTopicDay
            End Get
            Set(ByVal value As Integer)
                _HotTopicDay = value
            End Set
        End Property
        Public Property s() As Byte
            Get
                Return _s
            End Get
            Set(ByVal value As Byte)
                _s = value
            End Set
        End Property
        ''' <summary>
        ''' UserName is stored as given; an unset value reads as Nothing, not an empty string.
        ''' </summary>
        Public Property UserName() As String
            Get
                Return _UserName
            End Get
            Set(ByVal value As String)
                _UserName = value
            End Set
        End Property
#End Region
#End Region
    End Class
End Namespace
