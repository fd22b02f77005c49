' Holds one quick-launch entry: a name, a URL, a picture path with its width and height, a title
' and a user name. ValviNixQuickLanuchs is its ArrayList-based list.
Namespace Components
Public Class ValviNixQuickLaunch
Private _QuickID As Integer
Private _QuickName,_QuickUrl,_QuickPic As String
''' <summary>
''' Width and height are Bytes, so neither can exceed 255. Converting a larger size into them throws
''' OverflowException, and both default to 0.
''' </summary>
Private _PicWidth,_PicHeight As Byte
''' <summary>
''' UserName is a plain string stored with the entry. This class does not look it up or check it.
''' </summary>
Private _QuickTitle,_UserName As String

Public Property QuickID() As Integer
Get
    Return(Me._QuickID)
End Get
Set(ByVal Value As Integer)
    Me._QuickID=Value
End Set
End Property
Public Property QuickName() As String
Get
    Return(Me._QuickName)
End Get
Set(ByVal Value As String)
    Me._QuickName=Value
End Set
End Property
Public Property QuickUrl() As String
Get
    Return(Me._QuickUrl)
End Get
Set(ByVal Value As String)
    Me._QuickUrl=Value
End Set
End Property
Public Property QuickPic() As String
Get
    Return(Me._QuickPic)
End Get
Set(ByVal Value As String)
    Me._QuickPic=Value
End Set
End Property
Public Property PicWidth() As Byte
Get
    Return(Me._PicWidth)
End Get
Set(ByVal Value As Byte)
    Me._PicWidth=Value
End Set
End Property
Public Property PicHeight() As Byte
Get
    Return(Me._PicHeight)
End Get
Set(ByVal Value As Byte)
    Me._PicHeight=Value
End Set
End Property
Public Property QuickTitle() As String
Get
    Return(Me._QuickTitle)
End Get
Set(ByVal Value As String)
    Me._QuickTitle=Value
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
End Class
''' <summary>
''' Untyped ArrayList holding ValviNixQuickLaunch items.
''' </summary>
Public Class ValviNixQuickLanuchs
Inherits ArrayList
End Class
End Namespace
