Namespace Controls
    '=================================================================
    '定义 类 'ValviNixMessage'
    '=================================================================
    Public Class ValviNixMessage
        Inherits System.Web.UI.Control
        Implements System.Web.UI.INamingContainer

        '创建一个错误模板
        Private _ErrTemplate As String
        '创建一个成功模板
        Private _SucTemplate As String
        '定义一个空的 DataSource,用于接收数据
        Private _DataSource As Object
        '定义成功模板和错误模板要接受数据的控件
        Private _ErrControls As String, _SucControls As String
        ''' <summary>
        ''' 0 selects the error template and ErrControls; any other value selects the success
        ''' template and SucControls.
        ''' </summary>
        Dim _MessageType As Byte = 0

        Public WriteOnly Property ErrTemplate() As String
            Set(ByVal Value As String)
                _ErrTemplate = Value
            End Set

        End Property

        Public WriteOnly Property SucTemplate() As String
            Set(ByVal Value As String)
                _SucTemplate = Value
            End Set
        End Property

        Public WriteOnly Property DataSource() As Object
            Set(ByVal Value As Object)
                _DataSource = Value
            End Set
        End Property


        ''' <summary>
        ''' ErrControls and SucControls are Repeater IDs looked up inside whichever template is
        ''' loaded, so each must exist in its own template.
        ''' </summary>
        Public WriteOnly Property ErrControls() As String
            Set(ByVal Value As String)
                _ErrControls = Value
            End Set

        End Property

        Public WriteOnly Property SucControls() As String
            Set(ByVal Value As String)
                _SucControls = Value
            End Set
        End Property


        Public WriteOnly Property MessageType() As Byte
            Set(ByVal Value As Byte)
                _MessageType = Value
            End Set

        End Property

        ''' <summary>
        ''' Both template paths are used as full paths, with no skin folder added.
        ''' </summary>
        Protected Overrides Sub CreateChildControls()

            '将模板装入一个临时控件
            Dim Ctl As System.Web.UI.Control
            ' The same _MessageType test is repeated in InitializeTemplate, so the loaded template
            ' and the Repeater ID always come from the same pair.
            If _MessageType = 0 Then
                Ctl = Page.LoadControl(_ErrTemplate)
            Else
                Ctl = Page.LoadControl(_SucTemplate)
            End If

            '对该控件进行初始化
            InitializeTemplate(Ctl)

            '加入到控件集合
            Me.Controls.Add(Ctl)


        End Sub

        ''' <summary>
        ''' The Repeater is bound before the template joins this control's Controls collection.
        ''' </summary>
        Private Sub InitializeTemplate(ByVal Ctl As System.Web.UI.Control)

            Dim Rep As System.Web.UI.WebControls.Repeater
            If _MessageType = 0 Then
                Rep = CType(Ctl.FindControl(_ErrControls), System.Web.UI.WebControls.Repeater)
            Else
                Rep = CType(Ctl.FindControl(_SucControls), System.Web.UI.WebControls.Repeater)
            End If
            ' _DataSource is bound as given, so it must be something a Repeater accepts, an
            ' IEnumerable or IListSource.
            Rep.DataSource = _DataSource : Rep.DataBind()

        End Sub


    End Class
End Namespace
