Imports System
Imports System.ComponentModel.Design
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports IxneTro.ValviNixCheck

Namespace Controls
    ''' <summary>
    ''' Shows a ranked or filtered member list. CreateChildControls loads a skin template, and
    ''' InitializeTemplate fills its header Literal, preselects the sort dropdown and binds the
    ''' repeater named by ControlName to DataSource. ForumConfig, Template, ControlName and
    ''' DataSource must all be set before child controls are built, and Orders picks both the header
    ''' title and the dropdown entry.
    ''' </summary>
    Public Class ValviNixTopList
        Inherits Control
        Implements INamingContainer

#Region "Controls-Properties"
        ''' <summary>
        ''' Header Literal whose template text holds the {$Message$}, {$UserCount$} and
        ''' {$PostCount$} tokens.
        ''' </summary>
        Private MessageShow As Literal
        Private DROrders As DropDownList


        Dim _Template As String
        Dim _ControlName As String
        Private _ForumConfig As ForumConfig
        Private _DataSource As Components.ValviNixUsers
        ''' <summary>
        ''' List kind from 1 to 5. Any other value gets the same header as 1, and no dropdown item
        ''' is selected unless one has that value.
        ''' </summary>
        Dim _Orders As Byte

        Public WriteOnly Property Template() As String
            Set(ByVal Value As String)
                _Template = Value
            End Set
        End Property

        Public WriteOnly Property ForumConfig() As ForumConfig
            Set(ByVal Value As ForumConfig)
                _ForumConfig = Value
            End Set
        End Property

        Public WriteOnly Property DataSource() As Components.ValviNixUsers
            Set(ByVal Value As Components.ValviNixUsers)
                _DataSource = Value
            End Set
        End Property

        Public WriteOnly Property ControlName() As String
            Set(ByVal Value As String)
                _ControlName = Value
            End Set
        End Property

        Public WriteOnly Property Orders() As Byte
            Set(ByVal Value As Byte)
                _Orders = Value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' A postback looks up posted fields before the page's Load hands on the config; the
        ''' children wait for it, and the page reads their fields after Load.
        ''' </summary>
        Protected Overrides Sub EnsureChildControls()
            If Not _ForumConfig Is Nothing Then MyBase.EnsureChildControls()
        End Sub

        Protected Overloads Overrides Sub CreateChildControls()
            Dim childTab As Control

            childTab = Page.LoadControl(_ForumConfig.ValviNixSkin.Template + _Template)
            InitializeTemplate(childTab)
            Controls.Add(childTab)
        End Sub

        Private Sub InitializeTemplate(ByVal Ctl As Control)
            Dim MyValviNixRepeater As Repeater
            Dim MyValviNixBaseInfo As Components.Admin.ValviNixBaseInfo = _ForumConfig.IIxneTroData.ValviNixBaseInfo

            MessageShow = CType(Ctl.FindControl("MessageShow"), Literal)
            ' Each case only changes the {$Message$} title; the user and post totals come from the
            ' same base info in every case. For Orders 3 the title becomes 论坛20大富翁, and Replace
            ' leaves the text unchanged for any token the template lacks.
            Select Case _Orders
                Case 1
                    MessageShow.Text = MessageShow.Text.Replace("{$Message$}", "发帖总数Top20").Replace("{$UserCount$}", MyValviNixBaseInfo.UserCount.ToString).Replace("{$PostCount$}", MyValviNixBaseInfo.PostCount.ToString)
                Case 2
                    MessageShow.Text = MessageShow.Text.Replace("{$Message$}", "最新注册用户").Replace("{$UserCount$}", MyValviNixBaseInfo.UserCount.ToString).Replace("{$PostCount$}", MyValviNixBaseInfo.PostCount.ToString)
                Case 3
                    MessageShow.Text = MessageShow.Text.Replace("{$Message$}", "论坛20大富翁").Replace("{$UserCount$}", MyValviNixBaseInfo.UserCount.ToString).Replace("{$PostCount$}", MyValviNixBaseInfo.PostCount.ToString)
                Case 4
                    MessageShow.Text = MessageShow.Text.Replace("{$Message$}", "所有用户列表").Replace("{$UserCount$}", MyValviNixBaseInfo.UserCount.ToString).Replace("{$PostCount$}", MyValviNixBaseInfo.PostCount.ToString)
                Case 5
                    MessageShow.Text = MessageShow.Text.Replace("{$Message$}", "论坛管理团队").Replace("{$UserCount$}", MyValviNixBaseInfo.UserCount.ToString).Replace("{$PostCount$}", MyValviNixBaseInfo.PostCount.ToString)
                Case Else
                    MessageShow.Text = MessageShow.Text.Replace("{$Message$}", "发帖总数Top20").Replace("{$UserCount$}", MyValviNixBaseInfo.UserCount.ToString).Replace("{$PostCount$}", MyValviNixBaseInfo.PostCount.ToString)
            End Select
            MyValviNixBaseInfo = Nothing

            DROrders = CType(Ctl.FindControl("DROrders"), DropDownList)
            ' Item values are converted with CDbl, so every value in the template's DROrders list
            ' must be numeric or the conversion throws. Exit For stops at the first match, so this
            ' loop selects at most one item.
            For I As Integer = 0 To DROrders.Items.Count - 1
                If CDbl(DROrders.Items(I).Value) = _Orders Then
                    DROrders.Items(I).Selected = True
                    Exit For
                End If
            Next

            ' The template must hold a Repeater whose ID equals ControlName; otherwise FindControl
            ' returns Nothing and the DataSource assignment throws.
            MyValviNixRepeater = CType(Ctl.FindControl(_ControlName), Repeater)
            MyValviNixRepeater.DataSource = _DataSource
            MyValviNixRepeater.DataBind()
        End Sub
    End Class
End Namespace
