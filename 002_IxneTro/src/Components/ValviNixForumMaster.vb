' Links one user to one forum, with the names stored beside the IDs and two flags, plus an
' ArrayList-based list type. UserName and ForumName are kept apart from UserID and ForumID.
' Nothing here keeps a name in step with its ID, so whoever fills the record must set both.
Namespace Components
Public Class ValviNixForumMaster
Private _ID, _UserID As Integer
Private _UserName As String
Private _ForumID As Integer
Private _ForumName As String
Private _IsMainMaster, _IsPassed As Boolean
''' <summary>
''' Holds DateTime.MinValue until assigned. This class does not tie it to IsPassed, so a record can
''' be marked passed without any time being set.
''' </summary>
Private _PassedTime As DateTime
Private _ReadMe As String

Public Property [ID]() As Integer
Get
    Return(Me._ID)
End Get
Set(ByVal Value As Integer)
    Me._ID=Value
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
Public Property UserName() As String
Get
    Return(Me._UserName)
End Get
Set(ByVal Value As String)
    Me._UserName=Value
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
Public Property ForumName() As String
Get
    Return(Me._ForumName)
End Get
Set(ByVal Value As String)
    Me._ForumName=Value
End Set
End Property
Public Property IsMainMaster() As Boolean
Get
    Return(Me._IsMainMaster)
End Get
Set(ByVal Value As Boolean)
    Me._IsMainMaster=Value
End Set
End Property
Public Property IsPassed() As Boolean
Get
    Return(Me._IsPassed)
End Get
Set(ByVal Value As Boolean)
    Me._IsPassed=Value
End Set
End Property
Public Property PassedTime() As DateTime
Get
    Return(Me._PassedTime)
End Get
Set(ByVal Value As DateTime)
    Me._PassedTime=Value
End Set
End Property
Public Property ReadMe() As String
Get
    Return(Me._ReadMe)
End Get
Set(ByVal Value As String)
    Me._ReadMe=Value
End Set
End Property
End Class
''' <summary>
''' Untyped ArrayList of ValviNixForumMaster. Nothing stops other types from being added.
''' </summary>
Public Class ValviNixForumMasters
Inherits ArrayList
End Class
End Namespace
