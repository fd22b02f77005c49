Imports System.web
Imports System.web.caching

Namespace Components
Public Class ValviNixUserGroup
Private _UserGroupID As Integer
Private _UserGroupName As String
Private _UserGroupSetting() As String 

Public Property UserGroupID() As Integer
Get
    Return(Me._UserGroupID)
End Get
Set(ByVal Value As Integer)
    Me._UserGroupID=Value
End Set
End Property
Public Property UserGroupName() As String
Get
    Return(Me._UserGroupName)
End Get
Set(ByVal Value As String)
    Me._UserGroupName=Value
End Set
End Property
''' <summary>
''' Same comma split as ValviNixUserGrade.UserGroupSetting: a write ignores I, and a read before any
''' write throws NullReferenceException.
''' </summary>
Default Public Property UserGroupSetting(ByVal I As Integer) As String 
Get
     Return Me._UserGroupSetting(I)
End Get
Set(ByVal Value As String)
    Me._UserGroupSetting=Value.Split(Char.Parse(","))
End Set
End Property
End Class


Public Class ValviNixUserGroups
Inherits ArrayList
End Class
End Namespace
