' Wraps one message string in a get/set property with no checks; an unset Message reads as
' Nothing.
Namespace Components
    Public Class ValviNixMessage
#Region "Private member variables"
        Private _Message As String
#End Region

#Region "Class property definitions"

#Region "Define Get Property Procedures"
        Public Property Message() As String
            Get
                Return _Message
            End Get
            Set(ByVal value As String)
                _Message = value
            End Set
        End Property

#End Region
#End Region

    End Class
End Namespace
