' Carries the page header pieces and builds the menu markup. Callers fill the write-only SkinList,
' IxneTroColors, UserID and ForumID, plus Master, then read Menu. Menu turns these into JavaScript
' variables followed by a script include. Logo, Banner and News are plain stored strings.
Namespace Components
    Public Class ValviNixHeader
#Region "Private member variables"
        Private _Logo As String
        Private _Banner As String
        Private _Menu As String
        Private _News As String
        Private _SkinList As String
        Private _ForumID As Integer
        Private _UserID As Integer
        Private _IxneTroColors As String
        ''' <summary>
        ''' _Master starts False, so Menu writes false until Master is set to True.
        ''' </summary>
        Private _Master As Boolean = False
#End Region

#Region "Class property definitions"

#Region "Define Get Property Procedures"
        Public Property Logo() As String
            Get
                Return _Logo
            End Get
            Set(ByVal value As String)
                _Logo = value
            End Set
        End Property

        Public Property Banner() As String
            Get
                Return _Banner
            End Get
            Set(ByVal value As String)
                _Banner = value
            End Set
        End Property

        Public Property Master() As Boolean
            Get
                Return _Master
            End Get
            Set(ByVal value As Boolean)
                _Master = value
            End Set
        End Property

        ''' <summary>
        ''' Set SkinList, IxneTroColors, UserID and ForumID before reading this. Unset strings come
        ''' out empty, and unset numbers come out as 0.
        ''' </summary>
        Public ReadOnly Property Menu() As String
            Get
                ' SkinList and IxneTroColors go inside single-quoted JavaScript strings. UserID
                ' and ForumID are written as bare numbers.
                _Menu = "<script language=""JavaScript1.2"">var IxneTroSkinList='" & _SkinList & "';"
                _Menu += vbLf
                _Menu += "var IxneTroColors='" & _IxneTroColors & "';"
                _Menu += vbLf
                _Menu += "var UserID=" & _UserID & ";"
                _Menu += vbLf
                ' Boolean.ToString gives True or False, and ToLower turns that into the JavaScript
                ' literal true or false.
                _Menu += "var Master = " & _Master.ToString.ToLower & ";" & vbLf
                _Menu += "var ForumID=" & _ForumID & ";</script>"
                ' The variable block comes before the external script tag, so those globals
                ' already exist when that script loads.
                _Menu += "<script type=""text/javascript"" language=""JavaScript1.2"" src=""Js/ValviNixMenu.js""></script>"
                ' _Menu is rebuilt from scratch on every read, so later changes to the inputs show
                ' up on the next read. For example, UserID 5, ForumID 12 and Master False yield
                ' var UserID=5;, var Master = false; and var ForumID=12;.
                Menu = _Menu
            End Get
        End Property

        ''' <summary>
        ''' SkinList, ForumID, UserID and IxneTroColors have no getters. Their values can only be
        ''' read back through the Menu markup.
        ''' </summary>
        Public WriteOnly Property SkinList() As String
            Set(ByVal value As String)
                _SkinList = value
            End Set
        End Property
        Public WriteOnly Property ForumID() As Integer
            Set(ByVal value As Integer)
                _ForumID = value
            End Set
        End Property
        Public WriteOnly Property UserID() As Integer
            Set(ByVal value As Integer)
                _UserID = value
            End Set
        End Property

        Public WriteOnly Property IxneTroColors() As String
            Set(ByVal value As String)
                _IxneTroColors = value
            End Set
        End Property
        Public Property News() As String
            Get
                Return _News
            End Get
            Set(ByVal value As String)
                _News = value
            End Set
        End Property
#End Region
#End Region
    End Class
End Namespace
