Namespace Components
Public Class ValviNixLockIP
Private _ID As Integer
''' <summary>
''' Single holds whole numbers exactly only up to 16,777,216. Values between 2,147,483,648 and
''' 4,294,967,295 are stored in steps of 256.
''' </summary>
Private _IP1 As Single
Private _IP2 As Single
''' <summary>
''' The string forms are set separately, and nothing converts between them and IP1 or IP2.
''' </summary>
Private _SIP1,_SIP2 As String

Public Property [ID]() As Integer
Get
    Return(Me._ID)
End Get
Set(ByVal Value As Integer)
    Me._ID=Value
End Set
End Property
Public Property IP1() As Single
Get
    Return(Me._IP1)
End Get
Set(ByVal Value As Single)
    Me._IP1=Value
End Set
End Property
Public Property IP2() As Single
Get
    Return(Me._IP2)
End Get
Set(ByVal Value As Single)
    Me._IP2=Value
End Set
End Property
Public Property SIP1() As String
Get
    Return(Me._SIP1)
End Get
Set(ByVal Value As String)
    Me._SIP1=Value
End Set
End Property
Public Property SIP2() As String
Get
    Return(Me._SIP2)
End Get
Set(ByVal Value As String)
    Me._SIP2=Value
End Set
End Property
End Class
End Namespace
