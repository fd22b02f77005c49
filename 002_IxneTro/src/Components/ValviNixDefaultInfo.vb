Namespace Components
''' <summary>
''' Four independent strings, all Nothing until set, so readers must allow for Nothing.
''' </summary>
Public Class ValviNixDefaultInfo
''' <summary>
''' Backing fields for the four properties; the class gives no way to read or write them except
''' through their matching property, and nothing checks the values, so an empty or Nothing string is
''' stored as given.
''' </summary>
Private _Default_Info,_Default_Setting As String
Private _Default_Copyright,_Default_ForumStop As String

''' <summary>
''' Getter and setter pass the value straight through, so a read returns exactly what was last set;
''' the other three properties work the same way.
''' </summary>
Public Property Default_Info() As String
Get
    Return(Me._Default_Info)
End Get
Set(ByVal Value As String)
    Me._Default_Info=Value
End Set
End Property
Public Property Default_Setting() As String
Get
    Return(Me._Default_Setting)
End Get
Set(ByVal Value As String)
    Me._Default_Setting=Value
End Set
End Property
Public Property Default_Copyright() As String
Get 
    Return(Me._Default_Copyright)
End Get
Set(ByVal Value As String )
    Me._Default_Copyright=Value
End Set
End Property
Public Property Default_ForumStop() As String
Get
    Return(Me._Default_ForumStop)
End Get
Set(ByVal Value As String)
    Me._Default_ForumStop=Value
End Set
End Property
End Class
End Namespace
