' Holds a snapshot of board-wide counters and related values as settable properties, and
' ValviNixBaseInfos collects such snapshots in an ArrayList. Nothing here computes or checks the
' numbers. Each property stores what a caller assigns, so the counts, the date and the last-user
' name keep their defaults (0, DateTime.MinValue, Nothing) until set. LastPostInfo is the
' exception: its setter splits one delimited string into parts, and its getter reads them back by
' position.
Imports System.Web

Namespace Components.Admin
Public Class ValviNixBaseInfo
Private _PostCount,_TopicCount,_UserCount,_NotPassUser,_ForumCount As Integer
Private _LastUser As String
Private _MaxOnline As Integer
Private _MaxOnlineDate As DateTime
Private _TodayCount,_YesterDayCount As Integer
Private _LastPostInfo() As String
Private _MaxPostCount As Integer

Public Property PostCount() As Integer
Get
    Return(Me._PostCount)
End Get
Set(ByVal Value As Integer)
    Me._PostCount=Value
End Set
End Property
Public Property TopicCount() As Integer
Get
    Return(Me._TopicCount)
End Get
Set(ByVal Value As Integer)
    Me._TopicCount=Value
End Set
End Property
Public Property UserCount() As Integer
Get
    Return(Me._UserCount)
End Get
Set(ByVal Value As Integer)
    Me._UserCount=Value
End Set
End Property
Public Property NotPassUser() As Integer
Get
    Return(Me._NotPassUser)
End Get
Set(ByVal Value As Integer)
    Me._NotPassUser=Value
End Set
End Property
Public Property ForumCount() As Integer
Get
    Return(Me._ForumCount)
End Get
Set(ByVal Value As Integer)
    Me._ForumCount=Value
End Set
End Property
Public Property LastUser() As String
Get
    Return(Me._LastUser)
End Get
Set(ByVal Value As String)
    Me._LastUser=Value
End Set
End Property
Public Property MaxOnline() As Integer
Get
    Return(Me._MaxOnline)
End Get
Set(ByVal Value As Integer)
    Me._MaxOnline=Value
End Set
End Property
Public Property MaxOnlineDate() As DateTime
Get
    Return(Me._MaxOnlineDate)
End Get
Set(ByVal Value As DateTime)
    Me._MaxOnlineDate=Value
End Set
End Property
Public Property TodayCount() As Integer
Get
    Return(Me._TodayCount)
End Get
Set(ByVal Value As Integer)
    Me._TodayCount=Value
End Set
End Property
Public Property YesterDayCount() As Integer
Get
    Return(Me._YesterDayCount)
End Get
Set(ByVal Value As Integer)
    Me._YesterDayCount=Value
End Set
End Property
''' <summary>
''' As the Default property, info(2) is shorthand for info.LastPostInfo(2). The setter ignores its
''' index and always replaces the whole array.
''' </summary>
Default Public Property LastPostInfo(ByVal i As Integer) As String 
Get
     ' Before any write the array is Nothing, so this throws NullReferenceException. An index at
     ' or past the part count throws IndexOutOfRangeException, so three parts allow indexes 0 to
     ' 2.
     Return(Me._LastPostInfo(i))
End Get
Set(ByVal Value As String )
    ' Splits on "|$", as the fields are stored, so "7|$Title|$Bob" gives three parts and
    ' LastPostInfo(2) returns "Bob". A Nothing value throws here.
    Me._LastPostInfo=Split(Value, "|$")
End Set
End Property
Public Property MaxPostCount() As Integer
Get
    Return(Me._MaxPostCount)
End Get
Set(ByVal Value As Integer)
    Me._MaxPostCount=Value
End Set
End Property
End Class


Public Class ValviNixBaseInfos
Inherits ArrayList
End Class
End Namespace
