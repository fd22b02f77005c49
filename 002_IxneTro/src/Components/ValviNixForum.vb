Namespace Components

    ''' <summary>
    ''' One board or category, as the data layer reads it from the table ValviNixForum. The default
    ''' property reads field i of Forum_Setting, whose fields are joined by "|$".
    ''' </summary>
    Public Class ValviNixForum

#Region "Private member variables"
        ''' <summary>
        ''' Key of the board. ValviNixTopTopic compares it with ForumConfig.ForumID to decide which
        ''' board's check box is rendered already ticked.
        ''' </summary>
        Private _ForumID As Integer
        ''' <summary>
        ''' Holds plain text with no HTML encoding of its own. ValviNixTopTopic passes it through
        ''' HttpUtility.HtmlEncode before writing it into markup, and any other page that writes it
        ''' into HTML must do the same.
        ''' </summary>
        Private _ForumName As String
        Private _ParentID As Integer
        ''' <summary>
        ''' Short, so the depth is limited to -32768 through 32767.
        ''' </summary>
        Private _ForumDepth As Short
        ''' <summary>
        ''' ClassOrders, ForumOrders and ForumChild are Byte, so each holds only 0 to 255.
        ''' Converting a larger number into one of them raises an OverflowException instead of
        ''' wrapping.
        ''' </summary>
        Private _ClassOrders As Byte
        Private _ForumOrders As Byte
        Private _ForumChild As Byte
        Private _ForumReadme As String
        Private _ForumMaster As String
        Private _ForumPic As String
        Private _SkinID As Integer
        ''' <summary>
        ''' Starts as a one-element array holding an empty string, so reading ForumAds(0) before the
        ''' setter runs returns that element instead of failing. The setter accepts any array,
        ''' Nothing included.
        ''' </summary>
        Private _ForumAds As String() = {""}
        Private _ParentStr As String
        Private _ClassParentID As Integer
        Private _AreaTopList As String
        Private _Forum_UserSetting As String
        Private _CustomSetting As String
        ''' <summary>
        ''' TodayPost, TotalPost and TotalTopic match the three counts of ValviNixForumLastPost. The
        ''' four LastPostInfo_ strings keep the last post as separate fields instead of one array.
        ''' </summary>
        Private _TodayPost As Integer
        Private _TotalPost As Integer
        Private _TotalTopic As Integer
        Private _LastPostInfo_Author As String
        ''' <summary>
        ''' The date is kept as a String, so no parsing or culture conversion happens in this class.
        ''' Callers that compare or sort by it must convert it themselves.
        ''' </summary>
        Private _LastPostInfo_Date As String
        Private _LastPostInfo_Topic As String
        Private _LastPostInfo_LastUrl As String
        Private _ForumShowPic As String
        Private _ForumShowPicTitle As String
        ''' <summary>
        ''' _Forum_Setting and _Forum_SettingArray are meant to change together, and only the
        ''' Forum_Setting setter does that. Writing either field directly would leave the default
        ''' property returning fields of an older setting.
        ''' </summary>
        Private _Forum_Setting As String
        Private _Forum_SettingArray() As String
#End Region

#Region "Class property definitions"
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
        Public Property ParentID() As Integer
            Get
                Return _ParentID
            End Get
            Set(ByVal value As Integer)
                _ParentID = value
            End Set
        End Property
        Public Property ForumDepth() As Short
            Get
                Return _ForumDepth
            End Get
            Set(ByVal value As Short)
                _ForumDepth = value
            End Set
        End Property
        Public Property ClassOrders() As Byte
            Get
                Return _ClassOrders
            End Get
            Set(ByVal value As Byte)
                _ClassOrders = value
            End Set
        End Property
        Public Property ForumOrders() As Byte
            Get
                Return _ForumOrders
            End Get
            Set(ByVal value As Byte)
                _ForumOrders = value
            End Set
        End Property
        Public Property ForumChild() As Byte
            Get
                Return _ForumChild
            End Get
            Set(ByVal value As Byte)
                _ForumChild = value
            End Set
        End Property
        Public Property ForumReadme() As String
            Get
                Return _ForumReadme
            End Get
            Set(ByVal value As String)
                _ForumReadme = value
            End Set
        End Property
        Public Property ForumMaster() As String
            Get
                Return _ForumMaster
            End Get
            Set(ByVal value As String)
                _ForumMaster = value
            End Set
        End Property
        Public Property ForumPic() As String
            Get
                Return _ForumPic
            End Get
            Set(ByVal value As String)
                _ForumPic = value
            End Set
        End Property
        Public Property SkinID() As Integer
            Get
                Return _SkinID
            End Get
            Set(ByVal value As Integer)
                _SkinID = value
            End Set
        End Property
        ''' <summary>
        ''' Returns the array itself, not a copy, so assigning an element through this getter
        ''' changes the ads of this board object.
        ''' </summary>
        Public Property ForumAds() As String()
            Get
                Return _ForumAds
            End Get
            Set(ByVal value As String())
                _ForumAds = value
            End Set
        End Property
        Public Property ParentStr() As String
            Get
                Return _ParentStr
            End Get
            Set(ByVal value As String)
                _ParentStr = value
            End Set
        End Property
        Public Property ClassParentID() As Integer
            Get
                Return _ClassParentID
            End Get
            Set(ByVal value As Integer)
                _ClassParentID = value
            End Set
        End Property
        Public Property AreaTopList() As String
            Get
                Return _AreaTopList
            End Get
            Set(ByVal value As String)
                _AreaTopList = value
            End Set
        End Property
        Public Property Forum_UserSetting() As String
            Get
                Return _Forum_UserSetting
            End Get
            Set(ByVal value As String)
                _Forum_UserSetting = value
            End Set
        End Property
        Public Property CustomSetting() As String
            Get
                Return _CustomSetting
            End Get
            Set(ByVal value As String)
                _CustomSetting = value
            End Set
        End Property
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
        Public Property LastPostInfo_Author() As String
            Get
                Return _LastPostInfo_Author
            End Get
            Set(ByVal value As String)
                _LastPostInfo_Author = value
            End Set
        End Property
        Public Property LastPostInfo_Date() As String
            Get
                Return _LastPostInfo_Date
            End Get
            Set(ByVal value As String)
                _LastPostInfo_Date = value
            End Set
        End Property
        Public Property LastPostInfo_Topic() As String
            Get
                Return _LastPostInfo_Topic
            End Get
            Set(ByVal value As String)
                _LastPostInfo_Topic = value
            End Set
        End Property
        Public Property LastPostInfo_LastUrl() As String
            Get
                Return _LastPostInfo_LastUrl
            End Get
            Set(ByVal value As String)
                _LastPostInfo_LastUrl = value
            End Set
        End Property
        Public Property ForumShowPic() As String
            Get
                Return _ForumShowPic
            End Get
            Set(ByVal value As String)
                _ForumShowPic = value
            End Set
        End Property
        Public Property ForumShowPicTitle() As String
            Get
                Return _ForumShowPicTitle
            End Get
            Set(ByVal value As String)
                _ForumShowPicTitle = value
            End Set
        End Property
        Public Property Forum_Setting() As String
            Get
                Return _Forum_Setting
            End Get
            Set(ByVal value As String)
                _Forum_Setting = value
                ' VB Split treats "|$" as one two-character delimiter, not as a set of characters.
                ' "a|$b|$c" yields {"a", "b", "c"} and Item(1) returns "b". A lone "|" or "$"
                ' inside a field stays part of that field.
                _Forum_SettingArray = Split(value, "|$")
            End Set
        End Property
        Default Public ReadOnly Property Item(ByVal I As Integer) As String
            Get
                ' A board that was not found has no settings: every field reads as Nothing.
                If _Forum_SettingArray Is Nothing Then Return Nothing
                ' An index at or past the number of fields raises IndexOutOfRangeException. For
                ' example, with "a|$b" Item(2) fails, so callers must know how many fields the
                ' stored setting holds.
                Return _Forum_SettingArray(I)
            End Get
        End Property
#End Region

    End Class

End Namespace
