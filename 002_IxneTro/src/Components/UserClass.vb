' Pairs an Integer ID with a name for one user class. UserClasses gathers these in an ArrayList,
' so items come back as Object and need casting.
Namespace Components
Public Class UserClass
Private _UserClassID As Integer
Private _UserClassName As String

Public Property UserClassID() As Integer
Get
    Return(Me._UserClassID)
End Get
Set(ByVal Value As Integer)
    Me._UserClassID=Value
End Set
End Property
Public Property UserClassName() As String
Get
    Return(Me._UserClassName)
End Get
Set(ByVal Value As String)
    Me._UserClassName=Value
End Set
End Property
End Class

Public Class UserClasses
Inherits ArrayList
End Class
End Namespace
