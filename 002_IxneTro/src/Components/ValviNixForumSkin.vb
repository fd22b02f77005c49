' Holds the settings of one forum skin: its ID and name, a template, a stylesheet path, several
' picture paths, four picture counts and a colour string. Each value sits in a private field
' behind a get/set property that stores exactly what it is given. Any joining, checking or
' defaulting of these paths happens in the code that reads them.
Namespace Components
    Public Class ValviNixForumSkin
#Region "Private member variables"
        Private _SkinID As Integer
        Private _Template As String
        Private _CssPath As String
        Private _NomalPath As String
        Private _ForumPicPath As String
        Private _TopicPicPath As String
        Private _StatePicPath As String
        Private _UBBPicPath As String
        ''' <summary>
        ''' The four count fields are Byte, so they hold only 0 to 255. Converting a larger Integer
        ''' for a setter raises an OverflowException in the caller's conversion.
        ''' </summary>
        Private _UBBPicCount As Byte
        Private _UserFaceCount As Byte
        Private _TopicFaceCount As Byte
        Private _EmotCount As Byte
        Private _SkinName As String
        ''' <summary>
        ''' _IxneTroColors is a plain string stored as given; no format is checked or parsed here.
        ''' </summary>
        Private _IxneTroColors As String
#End Region

#Region "Class property definitions"

#Region "Define Get Property Procedures"
        ''' <summary>
        ''' An unset SkinID reads as 0, and unset strings read as Nothing rather than as an empty
        ''' string.
        ''' </summary>
        Public Property SkinID() As Integer
            Get
                Return _SkinID
            End Get
            Set(ByVal value As Integer)
                _SkinID = value
            End Set
        End Property

        ''' <summary>
        ''' Template is kept as given, with no check that it is non-empty or names a file.
        ''' </summary>
        Public Property Template() As String
            Get
                Return _Template
            End Get
            Set(ByVal value As String)
                _Template = value
            End Set
        End Property

        Public Property CssPath() As String
            Get
                Return _CssPath
            End Get
            Set(ByVal value As String)
                _CssPath = value
            End Set
        End Property

        ''' <summary>
        ''' NomalPath keeps its name as spelled here. Renaming it changes the public property name
        ''' that every caller uses.
        ''' </summary>
        Public Property NomalPath() As String
            Get
                Return _NomalPath
            End Get
            Set(ByVal value As String)
                _NomalPath = value
            End Set
        End Property

        Public Property ForumPicPath() As String
            Get
                Return _ForumPicPath
            End Get
            Set(ByVal value As String)
                _ForumPicPath = value
            End Set
        End Property

        Public Property TopicPicPath() As String
            Get
                Return _TopicPicPath
            End Get
            Set(ByVal value As String)
                _TopicPicPath = value
            End Set
        End Property

        Public Property StatePicPath() As String
            Get
                Return _StatePicPath
            End Get
            Set(ByVal value As String)
                _StatePicPath = value
            End Set
        End Property

        Public Property UBBPicPath() As String
            Get
                Return _UBBPicPath
            End Get
            Set(ByVal value As String)
                _UBBPicPath = value
            End Set
        End Property

        ''' <summary>
        ''' Nothing links a count to its path property; each is set and read on its own.
        ''' </summary>
        Public Property UBBPicCount() As Byte
            Get
                Return _UBBPicCount
            End Get
            Set(ByVal value As Byte)
                _UBBPicCount = value
            End Set
        End Property

        Public Property UserFaceCount() As Byte
            Get
                Return _UserFaceCount
            End Get
            Set(ByVal value As Byte)
                _UserFaceCount = value
            End Set
        End Property

        Public Property TopicFaceCount() As Byte
            Get
                Return _TopicFaceCount
            End Get
            Set(ByVal value As Byte)
                _TopicFaceCount = value
            End Set
        End Property

        Public Property EmotCount() As Byte
            Get
                Return _EmotCount
            End Get
            Set(ByVal value As Byte)
                _EmotCount = value
            End Set
        End Property

        ''' <summary>
        ''' SkinName is independent of SkinID, so setting one does not update the other.
        ''' </summary>
        Public Property SkinName() As String
            Get
                Return _SkinName
            End Get
            Set(ByVal value As String)
                _SkinName = value
            End Set
        End Property

        ''' <summary>
        ''' This is a separate copy from ValviNixHeader.IxneTroColors. Setting one does not change
        ''' the other.
        ''' </summary>
        Public Property IxneTroColors() As String
            Get
                Return _IxneTroColors
            End Get
            Set(ByVal value As String)
                _IxneTroColors = value
            End Set
        End Property
#End Region
#End Region
    End Class
End Namespace
