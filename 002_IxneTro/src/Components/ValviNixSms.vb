' Holds one short message: its ID, Author and Incept names, title, content, send time, three
' Boolean flags, a Byte flag and a size. Apart from SmsSize, which is computed on each read, every
' property simply stores and returns its field.
Namespace Components

    Public Class ValviNixSms

#Region "Private member variables"
        Private _SmsID As Integer
        ''' <summary>
        ''' A comma list before one As clause gives every name that type. So all four are String,
        ''' and the Boolean line below works the same way.
        ''' </summary>
        Private _Author, _Incept, _SmsTitle, _SmsContent As String
        Private _SendTime As Date
        Private _IsRead, _IsSend, _IsDel As Boolean
        ''' <summary>
        ''' Flag is a Byte, so it holds 0 to 255.
        ''' </summary>
        Private _Flag As Byte
        Private _SmsSize As Integer
#End Region

#Region "Class property definitions"

#Region "Define Get Property Procedures"
        Public Property SmsID() As Integer
            Get
                Return _SmsID
            End Get
            Set(ByVal value As Integer)
                _SmsID = value
            End Set
        End Property


        Public Property Author() As String
            Get
                Return _Author
            End Get
            Set(ByVal value As String)
                _Author = value
            End Set
        End Property


        Public Property Incept() As String
            Get
                Return _Incept
            End Get
            Set(ByVal value As String)
                _Incept = value
            End Set
        End Property


        Public Property SmsTitle() As String
            Get
                Return _SmsTitle
            End Get
            Set(ByVal value As String)
                _SmsTitle = value
            End Set
        End Property


        Public Property SmsContent() As String
            Get
                Return _SmsContent
            End Get
            Set(ByVal value As String)
                _SmsContent = value
            End Set
        End Property

        ''' <summary>
        ''' An unset SendTime reads as Date.MinValue rather than Nothing, because Date is a value
        ''' type.
        ''' </summary>
        Public Property SendTime() As Date
            Get
                Return _SendTime
            End Get
            Set(ByVal value As Date)
                _SendTime = value
            End Set
        End Property

        Public Property IsRead() As Boolean
            Get
                Return _IsRead
            End Get
            Set(ByVal value As Boolean)
                _IsRead = value
            End Set
        End Property
        Public Property IsSend() As Boolean
            Get
                Return _IsSend
            End Get
            Set(ByVal value As Boolean)
                _IsSend = value
            End Set
        End Property

        Public Property IsDel() As Boolean
            Get
                Return _IsDel
            End Get
            Set(ByVal value As Boolean)
                _IsDel = value
            End Set
        End Property

        Public Property Flag() As Byte
            Get
                Return _Flag
            End Get
            Set(ByVal value As Byte)
                _Flag = value
            End Set
        End Property

        ''' <summary>
        ''' SmsSize counts the UTF-16 characters of SmsContent, not bytes. Content abc gives 3, and
        ''' each Chinese character counts as 1. SmsContent must be set first, since the getter calls
        ''' ToCharArray on the field.
        ''' </summary>
        Public ReadOnly Property SmsSize() As Integer
            Get
                Return _SmsContent.ToCharArray.Length
            End Get
        End Property
#End Region
#End Region
    End Class

End Namespace
