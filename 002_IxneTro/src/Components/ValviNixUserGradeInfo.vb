' Describes one grade within a user group, with ValviNixUserGrades as its list. Besides the IDs, a
' name, a picture and a minimum post count, it exposes UserGroupSetting as a default indexed
' property backed by a string array. A write splits one comma-separated string into that array,
' and reads then pick out one part by position.
Namespace Components
''' <summary>
''' One grade within a user group. UserGrade is a Byte here but an Integer on ValviNixUser.
''' </summary>
Public Class ValviNixUserGrade
Private _UserGradeID,_UserGroupID,_LeastPost As Integer
Private _UserGradeName As String
Private _UserGradePic As String
Private _UserGrade As Byte
Private _UserGroupSetting() As String 
Public Property UserGradeID() As Integer
	Get
	    Return(Me._UserGradeID)
	End Get
	Set(ByVal Value As Integer)
	    Me._UserGradeID=Value
	End Set
End Property
Public Property UserGradeName() As String
	Get
	    Return(Me._UserGradeName)
	End Get
	Set(ByVal Value As String)
	    Me._UserGradeName=Value
	End Set
End Property
Public Property UserGroupID() As Integer
	Get
	    Return(Me._UserGroupID)
	End Get
	Set(ByVal Value As Integer)
	    Me._UserGroupID=Value
	End Set
End Property
Public Property LeastPost() As Integer
	Get
	    Return(Me._LeastPost)
	End Get
	Set(ByVal Value As Integer)
	    Me._LeastPost=Value
	End Set
End Property
Public Property UserGradePic() As String
	Get
	    Return(Me._UserGradePic)
	End Get
	Set(ByVal Value As String)
	    Me._UserGradePic=Value
	End Set
End Property
Public Property UserGrade() As Byte
	Get
	    Return(Me._UserGrade)
	End Get
	Set(ByVal Value As Byte)
	    Me._UserGrade=Value
	End Set
End Property
Default Public Property UserGroupSetting(ByVal I As Integer) As String 
Get
     Return Me._UserGroupSetting(I)
End Get 
Set(ByVal Value As String)
    ' The index is not used. Writing "1,0,5" replaces the whole array with three parts, after
    ' which grade(2) returns "5". "1,,5" keeps an empty middle part. A Nothing value throws
    ' NullReferenceException.
    Me._UserGroupSetting=Value.Split(Char.Parse(","))
End Set
End Property
End Class


Public Class ValviNixUserGrades
Inherits ArrayList
End Class
End Namespace
