' Holds an ID with two Double values, IP1 and IP2, beside two strings, SIP1 and SIP2. Nothing
' converts between the numeric pair and the string pair, so callers set each side themselves.
Namespace Components
Public Class ValviNixLockIP
Private _ID As Integer
Private _IP1 As Double
Private _IP2 As Double
Private _SIP1,_SIP2 As String

Public Property [ID]() As Integer
Get
    Return(Me._ID)
End Get
Set(ByVal Value As Integer)
    Me._ID=Value
End Set
End Property
Public Property IP1() As Double
Get
    Return(Me._IP1)
End Get
Set(ByVal Value As Double)
    Me._IP1=Value
End Set
End Property
Public Property IP2() As Double
Get
    Return(Me._IP2)
End Get
Set(ByVal Value As Double)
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
