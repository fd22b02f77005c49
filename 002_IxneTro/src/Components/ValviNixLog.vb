' Holds one log entry, with ValviNixLogs as its ArrayList-based list. Each entry carries log, post
' and forum IDs, text fields for the object, author, content and IP, a time and a Byte log type.
' ValviNixLogs adds LogCount, a number stored apart from the list items.
Namespace Components
Public Class ValviNixLog
Private _LogID,_PostID,_ForumID As Integer
Private _OObject,_Author,_Content,_AuthorIP As String
Private _PublicTime As DateTime
''' <summary>
''' Byte range is 0 to 255. Converting a larger value into it throws OverflowException.
''' </summary>
Private _LogType As Byte

Public Property LogID() As Integer
Get
    Return (Me._LogID)
End Get
Set (ByVal Value As Integer)
    Me._LogID=Value
End Set
End Property
Public Property PostID() As Integer
Get
    Return (Me._PostID)
End Get
Set (ByVal Value As Integer)
    Me._PostID=Value
End Set
End Property
Public Property ForumID() As Integer
Get
    Return (Me._ForumID)
End Get
Set (ByVal Value As Integer)
    Me._ForumID=Value
End Set
End Property
Public Property OObject() As String
Get
    Return (Me._OObject)
End Get
Set (ByVal Value As String )
    Me._OObject=Value
End Set
End Property
Public Property Author() As String
Get
    Return (Me._Author)
End Get
Set (ByVal Value As String )
    Me._Author=Value
End Set
End Property
Public Property Content() As String
Get
    Return (Me._Content)
End Get
Set (ByVal Value As String)
    Me._Content=Value
End Set
End Property
Public Property PublicTime() As DateTime
Get
    Return(Me._PublicTime)
End Get
Set (ByVal Value As DateTime)
    Me._PublicTime=Value
End Set
End Property
Public Property AuthorIP() As String
Get
    Return (Me._AuthorIP)
End Get
Set (ByVal Value As String )
    Me._AuthorIP=Value
End Set
End Property
Public Property LogType() As Byte
Get
    Return (Me._LogType)
End Get
Set (ByVal Value As Byte)
    Me._LogType=Value
End Set
End Property
End Class
Public Class ValviNixLogs
Inherits ArrayList
''' <summary>
''' Only callers set this value. Adding or removing items does not change it, so it can differ from
''' the Count inherited from ArrayList.
''' </summary>
Private _LogCount As Integer
Public Property LogCount() As Integer
Get
    Return (Me._LogCount)
End Get
Set (ByVal Value As Integer)
    Me._LogCount=Value
End Set
End Property
End Class
End Namespace
