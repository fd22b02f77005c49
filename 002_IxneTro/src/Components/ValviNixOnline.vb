' Models who is online. ValviNixOnline holds one visitor's record, and ValviNixOnlines is an
' ArrayList of them that also carries two totals. The caller assigns UserOnline and AllOnline;
' they are not counted from the list. GuestOnline is worked out from them on each read. The second
' namespace block adds ValviNixGoto, a small holder for a success flag, a topic ID, a reply ID and
' a Byte IsEmail value.
Namespace Components
''' <summary>
''' One visitor currently online. UserHidden is a Byte here but an Integer on ValviNixUser.
''' </summary>
Public Class ValviNixOnline
''' <summary>
''' The ID is a Double, not an Integer, so it can hold whole numbers beyond the Integer range.
''' </summary>
Private _OnlineID As Double
Private _UserName As String
Private _UserID As Integer
Private _UserHidden As Byte
Private _ForumID As Integer
Private _UserStats,_UserIP As String
Private _UserGroup As String
Private _UserGroupID As Integer
''' <summary>
''' Both times are DateTime.MinValue until set. Nothing here checks that LastTime is not earlier
''' than ComeTime.
''' </summary>
Private _ComeTime,_LastTime As DateTime
Private _Browser As String

Public Property OnlineID() As Double
Get
    Return(Me._OnlineID)
End Get
Set(ByVal Value As Double)
    Me._OnlineID=Value
End Set
End Property
Public Property UserName() As String
Get
    Return(Me._UserName)
End Get
Set(ByVal Value As String)
    Me._UserName=Value
End Set
End Property
Public Property UserID() As Integer
Get
    Return(Me._UserID)
End Get
Set(ByVal Value As Integer)
    Me._UserID=Value
End Set
End Property
Public Property UserHidden() As Byte
Get
    Return(Me._UserHidden)
End Get
Set(ByVal Value As Byte)
    Me._UserHidden=Value
End Set
End Property
Public Property ForumID() As Integer
Get 
    Return(Me._ForumID)
End Get
Set(ByVal Value As Integer)
    Me._ForumID=Value
End Set 
End Property
Public Property UserStats() As String
Get 
    Return(Me._UserStats)
End Get
Set(ByVal Value As String)
    Me._UserStats=Value
End Set 
End Property
Public Property UserIP() As String
Get
    Return(Me._UserIP)
End Get
Set(ByVal Value As String)
    Me._UserIP=Value
End Set
End Property
Public Property UserGroup() As String
Get
    Return(Me._UserGroup)
End Get
Set(ByVal Value As String)
    Me._UserGroup=Value
End Set
End Property
Public Property UserGroupID() As Integer
Get
    Return(Me._UserGroupID)
End Get
Set(ByVal Value As Integer)
    Me._UserGroupID=Value
End Set
End Property
Public Property ComeTime() As DateTime
Get 
    Return(Me._ComeTime)
End Get
Set(ByVal Value As DateTime)
    Me._ComeTime=Value
End Set 
End Property
Public Property LastTime() As DateTime
Get 
    Return(Me._LastTime)
End Get
Set(ByVal Value As DateTime)
    Me._LastTime=Value
End Set 
End Property
Public Property Browser() As String 
Get
    Return(Me._Browser)
End Get
Set(ByVal Value As String)
    Me._Browser=Value
End Set
End Property
End Class

Public Class ValviNixOnlines
Inherits ArrayList
''' <summary>
''' Neither total is derived from the list's Count. Each holds whatever was last assigned.
''' </summary>
Private _UserOnline,_AllOnline As Integer
Public Property UserOnline() As Integer
Get 
    Return(Me._UserOnline)
End Get
Set(ByVal Value As Integer)
    Me._UserOnline=Value
End Set 
End Property
''' <summary>
''' Computed on each read, not stored. With AllOnline 50 and UserOnline 12 it returns 38. If
''' UserOnline exceeds AllOnline, the result is negative.
''' </summary>
Public ReadOnly Property GuestOnline() As Integer
Get 
    Return(Me._AllOnline-Me._UserOnline)
End Get
End Property
Public Property AllOnline() As Integer
Get 
    Return(Me._AllOnline)
End Get
Set(ByVal Value As Integer)
    Me._AllOnline=Value
End Set 
End Property
End Class
End Namespace

Namespace Components
''' <summary>
''' IsOk defaults to False and both IDs default to 0 until a caller sets them.
''' </summary>
Public Class ValviNixGoto
Private _IsOk As Boolean
Private _TopicID,_ReplyID As Integer
Private _IsEmail As byte

Public Property IsOk() As Boolean
Get
    Return(Me._IsOk)
End Get
Set(ByVal Value As Boolean)
    Me._IsOk=Value
End Set
End Property
Public Property TopicID() As Integer 
Get
    Return(Me._TopicID)
End Get
Set(ByVal Value As Integer)
    Me._TopicID= Value
End Set
End Property
Public Property ReplyID() As Integer 
Get
    Return(Me._ReplyID)
End Get
Set(ByVal Value As Integer)
    Me._ReplyID= Value
End Set
End Property
Public Property IsEmail() As byte
Get
    Return(Me._IsEmail)
End Get
Set(ByVal Value As byte)
    Me._IsEmail= Value
End Set
End Property
End Class
End Namespace
