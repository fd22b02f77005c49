' Holds the data for one post as read-write properties added on top of ValviNixTopicList. Each
' getter returns its private backing field and each setter stores the value unchanged, with no
' checks or side effects. Callers can therefore fill and read the properties in any order. Two
' private fields have no property, so they are reachable only from inside this class.
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Security
Imports System.Web.Caching
Imports ValviNixMail
Imports System.Drawing.Imaging
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.ComponentModel

Namespace Components


    ''' <summary>
    ''' A ValviNixPost object also carries every member of ValviNixTopicList. None of the fields
    ''' here has an initializer, so until they are set, strings are Nothing, numbers are 0 and
    ''' IsSign is False.
    ''' </summary>
    Public Class ValviNixPost
        Inherits ValviNixTopicList


#Region "Properties"

        Private _Content As String
        Public Property Content() As String
            Get
                Return _Content
            End Get
            Set(ByVal Value As String)
                _Content = Value
            End Set
        End Property

        Private _RootID As Integer
        ''' <summary>
        ''' The Category and Description attributes are System.ComponentModel metadata that
        ''' designers such as a property grid read. They have no effect on getting or setting the
        ''' value.
        ''' </summary>
        <Category("输出"), Description("帖子根ＩＤ号。")> _
        Public Property RootID() As Integer
            Get
                Return _RootID
            End Get
            Set(ByVal value As Integer)
                _RootID = value
            End Set
        End Property


        Private _ParentID As Integer
        Public Property ParentID() As Integer
            Get
                Return _ParentID
            End Get
            Set(ByVal value As Integer)
                _ParentID = value
            End Set
        End Property

        Private _Length As Integer
        ''' <summary>
        ''' The setter accepts any Integer, including zero and negative values. Nothing here keeps
        ''' Length in step with the length of Content.
        ''' </summary>
        Public Property Length() As Integer
            Get
                Return _Length
            End Get
            Set(ByVal value As Integer)
                _Length = value
            End Set
        End Property

        Private _Orders As Integer
        Public Property Orders() As Integer
            Get
                Return _Orders
            End Get
            Set(ByVal value As Integer)
                _Orders = value
            End Set
        End Property


        Private _AuthorIP As String
        Public Property AuthorIP() As String
            Get
                Return _AuthorIP
            End Get
            Set(ByVal value As String)
                _AuthorIP = value
            End Set
        End Property

        Private _IsSign As Boolean
        Public Property IsSign() As Boolean
            Get
                Return _IsSign
            End Get
            Set(ByVal value As Boolean)
                _IsSign = value
            End Set
        End Property


        ''' <summary>
        ''' IsEmail is a Byte rather than a Boolean, so it can hold any value from 0 to 255.
        ''' Converting an Integer outside that range, such as 256, to Byte throws an
        ''' OverflowException before the setter runs.
        ''' </summary>
        Private _IsEmail As Byte
        Public Property IsEmail() As Byte
            Get
                Return _IsEmail
            End Get
            Set(ByVal value As Byte)
                _IsEmail = value
            End Set
        End Property

        Private _PostType As Byte
        ''' <summary>
        ''' PostType follows the same Byte range as IsEmail. Nothing here restricts which codes in 0
        ''' to 255 may be stored.
        ''' </summary>
        Public Property PostType() As Byte
            Get
                Return _PostType
            End Get
            Set(ByVal value As Byte)
                _PostType = value
            End Set
        End Property

        ''' <summary>
        ''' _PostTable has no property, so only code inside this class can read or assign it.
        ''' Subclasses cannot reach it either.
        ''' </summary>
        Private _PostTable As String


        Private _IsUpLoad As Byte
        ''' <summary>
        ''' Unlike its neighbours, this property has no access modifier. Visual Basic makes a class
        ''' property Public by default, so it is as visible as the others.
        ''' </summary>
        Property IsUpLoad() As Byte
            Get
                Return _IsUpLoad
            End Get
            Set(ByVal value As Byte)
                _IsUpLoad = value
            End Set
        End Property


        ''' <summary>
        ''' _LastPostInfo is private with no accessor, so like _PostTable it is reachable only from
        ''' inside this class.
        ''' </summary>
        Private _LastPostInfo As String

        Private _UBBCodes As String
        Public Property UBBCodes() As String
            Get
                Return _UBBCodes
            End Get
            Set(ByVal value As String)
                _UBBCodes = value
            End Set
        End Property


        Private _ForumParentStr As String
        Public Property ForumParentStr() As String
            Get
                Return _ForumParentStr
            End Get
            Set(ByVal value As String)
                _ForumParentStr = value
            End Set
        End Property


        Private _UserPassword As String
        ''' <summary>
        ''' The setter keeps the string exactly as it is passed in and does not transform it.
        ''' </summary>
        Public Property UserPassword() As String
            Get
                Return _UserPassword
            End Get
            Set(ByVal value As String)
                _UserPassword = value
            End Set
        End Property

        Private _AreaTopList As String
        Public Property AreaTopList() As String
            Get
                Return _AreaTopList
            End Get
            Set(ByVal value As String)
                _AreaTopList = value
            End Set
        End Property


        Private _TopTopicList As String
        Public Property TopTopicList() As String
            Get
                Return _TopTopicList
            End Get
            Set(ByVal value As String)
                _TopTopicList = value
            End Set
        End Property


        Private _UpFileInfo As String
        Public Property UpFileInfo() As String
            Get
                Return _UpFileInfo
            End Get
            Set(ByVal value As String)
                _UpFileInfo = value
            End Set
        End Property


#End Region





    End Class
End Namespace
