' Holds one friend-list entry: the friend's ID and name, a user name, a time, a friend group's ID
' and name, and contact strings. All values pass straight through get/set properties with no
' checks.
Namespace Components

    Public Class ValviNixFriend
#Region "Private member variables"
        Private _FriendID As Integer
        ''' <summary>
        ''' In VB, a comma list before one As clause gives every name that type. So both fields here
        ''' are String, as are all four on the later String line.
        ''' </summary>
        Private _FriendName, _UserName As String
        ''' <summary>
        ''' An unset PassedTime reads as Date.MinValue, not Nothing, because Date is a value type.
        ''' </summary>
        Private _PassedTime As Date
        ''' <summary>
        ''' FGroupID is a Byte, so it holds 0 to 255. It is separate from FGroupName, and nothing
        ''' keeps the two in step.
        ''' </summary>
        Private _FGroupID As Byte
        Private _FGroupName, _UserEmail, _HomePage, _UserOICQ As String
#End Region

#Region "Class property definitions"

#Region "Define Get Property Procedures"
        Public Property FriendID() As Integer
            Get
                Return _FriendID
            End Get
            Set(ByVal value As Integer)
                _FriendID = value
            End Set
        End Property


        ''' <summary>
        ''' FriendName and UserName are stored separately, and nothing here compares them.
        ''' </summary>
        Public Property FriendName() As String
            Get
                Return _FriendName
            End Get
            Set(ByVal value As String)
                _FriendName = value
            End Set
        End Property


        Public Property UserName() As String
            Get
                Return _UserName
            End Get
            Set(ByVal value As String)
                _UserName = value
            End Set
        End Property

        Public Property PassedTime() As Date
            Get
                Return _PassedTime
            End Get
            Set(ByVal value As Date)
                _PassedTime = value
            End Set
        End Property
        Public Property FGroupID() As Byte
            Get
                Return _FGroupID
            End Get
            Set(ByVal value As Byte)
                _FGroupID = value
            End Set
        End Property
        Public Property FGroupName() As String
            Get
                Return _FGroupName
            End Get
            Set(ByVal value As String)
                _FGroupName = value
            End Set
        End Property
        Public Property UserEmail() As String
            Get
                Return _UserEmail
            End Get
            Set(ByVal value As String)
                _UserEmail = value
            End Set
        End Property
        Public Property HomePage() As String
            Get
                Return _HomePage
            End Get
            Set(ByVal value As String)
                _HomePage = value
            End Set
        End Property
        Public Property UserOICQ() As String
            Get
                Return _UserOICQ
            End Get
            Set(ByVal value As String)
                _UserOICQ = value
            End Set
        End Property
#End Region
#End Region
    End Class

End Namespace
