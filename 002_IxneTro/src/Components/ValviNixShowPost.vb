' Every added property passes its value straight to a private field, except PublicTime. PublicTime
' converts between its String form and a stored Date.
Namespace Components
    ''' <summary>
    ''' One displayed post. It inherits the user fields of ValviNixUser and adds fields for the post
    ''' itself.
    ''' </summary>
    Public Class ValviNixShowPost
        Inherits ValviNixUser
        Private _PostID As Integer
        Private _Topic As String
        ''' <summary>
        ''' Content is stored as given with no encoding, so any HTML handling is left to the code
        ''' that renders it.
        ''' </summary>
        Private _Content As String
        Private _PublicTime As Date
        Private _Expression As String
        ''' <summary>
        ''' AuthorIP is kept as plain text with no format check.
        ''' </summary>
        Private _AuthorIP As String
        ''' <summary>
        ''' RootID is stored as given; nothing here checks it against PostID.
        ''' </summary>
        Private _RootID As Integer
        ''' <summary>
        ''' _IsBest starts False, and unset Integer fields start at 0.
        ''' </summary>
        Private _IsBest As Boolean
        Private _PostBuyUser As String
        ''' <summary>
        ''' PostOrders (String) and Orders (Integer) are separate fields, so setting one does not
        ''' change the other.
        ''' </summary>
        Private _PostOrders As String
        Private _Orders As Integer

        Public Property PostID() As Integer
            Get
                Return _PostID
            End Get
            Set(ByVal value As Integer)
                _PostID = value
            End Set
        End Property
        Public Property Topic() As String
            Get
                Return _Topic
            End Get
            Set(ByVal value As String)
                _Topic = value
            End Set
        End Property
        Public Property Content() As String
            Get
                Return _Content
            End Get
            Set(ByVal value As String)
                _Content = value
            End Set
        End Property

        ''' <summary>
        ''' PublicTime is typed String but backed by a Date, so VB converts on each access. The
        ''' getter formats the Date with the current culture. The setter parses the text and throws
        ''' InvalidCastException when the text is not a valid date. An unset value comes back as the
        ''' text of Date.MinValue.
        ''' </summary>
        Public Property PublicTime() As String
            Get
                Return _PublicTime
            End Get
            Set(ByVal value As String)
                _PublicTime = value
            End Set
        End Property
        Public Property Expression() As String
            Get
                Return _Expression
            End Get
            Set(ByVal value As String)
                _Expression = value
            End Set
        End Property
        Public Property AuthorIP() As String
            Get
                Return _AuthorIP
            End Get
            Set(ByVal value As String)
                _AuthorIP = value
            End Set
        End Property
        Public Property RootID() As Integer
            Get
                Return _RootID
            End Get
            Set(ByVal value As Integer)
                _RootID = value
            End Set
        End Property
        Public Property IsBest() As Boolean
            Get
                Return _IsBest
            End Get
            Set(ByVal value As Boolean)
                _IsBest = value
            End Set
        End Property
        Public Property PostBuyUser() As String
            Get
                Return _PostBuyUser
            End Get
            Set(ByVal value As String)
                _PostBuyUser = value
            End Set
        End Property
        Public Property PostOrders() As String
            Get
                Return _PostOrders
            End Get
            Set(ByVal value As String)
                _PostOrders = value
            End Set
        End Property
        Public Property Orders() As Integer
            Get
                Return _Orders
            End Get
            Set(ByVal value As Integer)
                _Orders = value
            End Set
        End Property
    End Class
End Namespace
