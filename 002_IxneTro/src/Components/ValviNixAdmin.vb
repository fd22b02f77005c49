' Holds one administrator account record, with ValviNixAdmins as the list type for it. Each
' property stores exactly what it is given, with no hashing, trimming or validation, so
' AdminPassword holds whatever string a caller assigns. LastLogin stays DateTime.MinValue and the
' strings stay Nothing until set.
Namespace Components
Public Class ValviNixAdmin
Private _AdminID As Integer
Private _AdminName As String
Private _AdminPassword As String
Private _FrontUser As String
''' <summary>
''' AdminFlag is a String, not a number or Boolean, so any parsing of it happens outside this class.
''' </summary>
Private _AdminFlag As String
Private _LastLogin As DateTime
Private _AdminLastIP As String

Public Property AdminID() As Integer
Get
    Return(Me._AdminID)
End Get
Set(ByVal Value As Integer)
    Me._AdminID=Value
End Set
End Property
Public Property AdminName() As String
Get
    Return(Me._AdminName)
End Get
Set(ByVal Value As String)
    Me._AdminName=Value
End Set
End Property
Public Property AdminPassword() As String
Get
    Return(Me._AdminPassword)
End Get
Set(ByVal Value As String )
    Me._AdminPassword=Value
End Set
End Property
Public Property FrontUser() As String
Get
    Return(Me._FrontUser)
End Get
Set(ByVal Value As String )
    Me._FrontUser=Value
End Set
End Property
Public Property AdminFlag() As String
Get
    Return(Me._AdminFlag)
End Get
Set(ByVal Value As String )
    Me._AdminFlag=Value
End Set
End Property
Public Property LastLogin() As DateTime
Get
    Return(Me._LastLogin)
End Get
Set(ByVal Value As DateTime)
    Me._LastLogin=Value
End Set
End Property
Public Property AdminLastIP() As String
Get
    Return(Me._AdminLastIP)
End Get
Set(ByVal Value As String)
    Me._AdminLastIP=Value
End Set
End Property
End Class
''' <summary>
''' Untyped ArrayList, so items must be cast back to ValviNixAdmin.
''' </summary>
Public Class ValviNixAdmins
Inherits ArrayList
End Class
End Namespace
