' Adds an SmsCount that callers set; it is not updated from the list's own Count.
Namespace Components
    Public Class ValviNixSmsList
        Inherits ArrayList
        Private _SmsCount As Integer

        Public Property SmsCount() As Integer
            Get
                Return _SmsCount
            End Get
            Set(ByVal value As Integer)
                _SmsCount = value
            End Set
        End Property
    End Class
End Namespace
