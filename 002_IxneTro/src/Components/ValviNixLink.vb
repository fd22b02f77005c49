' Holds one link entry, with ValviNixLinks as its list type. LinkUrl and LogoUrl are independent
' strings, and IsLogo is a separate flag that this class never checks against LogoUrl, so code
' that renders a logo should test both. Values are stored as given, with no URL checking or
' encoding.
Namespace Components
Public Class ValviNixLink
Private _LinkID As Integer
Private _LinkName As String
Private _LinkReadMe As String
Private _LinkUrl, _LogoUrl As String
''' <summary>
''' Both flags default to False until set.
''' </summary>
Private _IsLogo, _IsFriend As Boolean

Public Property LinkID() As Integer
Get
    Return (Me._LinkID)
End Get
Set(ByVal Value As Integer)
    Me._LinkID=Value
End Set
End Property
Public Property LinkName() As String
Get
    Return (Me._LinkName)
End Get
Set(ByVal Value As String)
    Me._LinkName=Value
End Set
End Property
Public Property LinkReadMe() As String
Get
    Return (Me._LinkReadMe)
End Get
Set(ByVal Value As String)
    Me._LinkReadMe=Value
End Set
End Property
Public Property LinkUrl() As String
Get
    Return (Me._LinkUrl)
End Get
Set(ByVal Value As String)
    Me._LinkUrl=Value
End Set
End Property
Public Property LogoUrl() As String
Get
    Return (Me._LogoUrl)
End Get
Set(ByVal Value As String)
    Me._LogoUrl=Value
End Set
End Property
Public Property IsLogo() As Boolean
Get
    Return (Me._IsLogo)
End Get
Set(ByVal Value As Boolean)
    Me._IsLogo=Value
End Set
End Property
Public Property IsFriend() As Boolean
Get
    Return (Me._IsFriend)
End Get
Set(ByVal Value As Boolean)
    Me._IsFriend=Value
End Set
End Property
End Class
''' <summary>
''' Untyped ArrayList, so each item must be cast back to ValviNixLink.
''' </summary>
Public Class ValviNixLinks
Inherits ArrayList
End Class
End Namespace
