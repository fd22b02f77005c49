' Holds one list entry with an ID, a name, a description text and a post count, plus
' ValviNixLists, an ArrayList of them.
Namespace Components
Public Class ValviNixList
Private _ListID,_PostCount As Integer
Private _ValviNixName,_ValviNixReadMe As String
''' <summary>
''' A Byte rather than a Boolean, so it holds 0 to 255. Converting a value outside that range into
''' it throws OverflowException.
''' </summary>
Private _IsDefault As Byte

Public Property ListID() As Integer
Get
    Return(Me._ListID)
End Get
Set(ByVal Value As Integer)
    Me._ListID=Value
End Set
End Property
Public Property ValviNixName() As String
Get
    Return(Me._ValviNixName)
End Get
Set(ByVal Value As String)
    Me._ValviNixName=Value
End Set
End Property
Public Property ValviNixReadMe() As String
Get
    Return(Me._ValviNixReadMe)
End Get
Set(ByVal Value As String)
    Me._ValviNixReadMe=Value
End Set
End Property
Public Property PostCount() As Integer
Get
    Return(Me._PostCount)
End Get
Set(ByVal Value As Integer)
    Me._PostCount=Value
End Set
End Property
Public Property IsDefault() As Byte
Get
    Return(Me._IsDefault)
End Get
Set(ByVal Value As Byte)
    Me._IsDefault=Value
End Set
End Property
End Class
Public Class ValviNixLists
Inherits ArrayList
End Class
End Namespace
