Imports IxneTro.Components, IxneTro.ValviNixCheck, System.Web.UI
Namespace Controls
''' <summary>
''' Loads the skin's header template and binds one ValviNixHeader to the repeater named by
''' ControlName.
''' </summary>
Public Class ValviNixTop
    Inherits System.Web.UI.Control
    Implements System.Web.UI.INamingContainer

    Private _Template As String
    Private _ControlName As String = "ValviNixTop"
    ''' <summary>
    ''' This field belongs to each instance, so every instance reads only the value assigned to it.
    ''' </summary>
    Private _ForumConfig As ForumConfig

    Public WriteOnly Property Template() As String
        Set(ByVal Value As String)
            _Template = Value
        End Set
    End Property

    Public WriteOnly Property ControlName() As String
        Set(ByVal Value As String)
            _ControlName = Value
        End Set
    End Property

    Public WriteOnly Property ForumConfig() As ForumConfig
        Set(ByVal Value As ForumConfig)
            _ForumConfig = Value
        End Set
    End Property

    ''' <summary>
    ''' A postback looks up posted fields before the page's Load hands on the config; the
    ''' children wait for it, and the page reads their fields after Load.
    ''' </summary>
    Protected Overrides Sub EnsureChildControls()
        If Not _ForumConfig Is Nothing Then MyBase.EnsureChildControls()
    End Sub

    Protected Overrides Sub CreateChildControls()
        Dim MyControl As Control

        ' The skin folder and Template are joined with no separator, so one of them must supply
        ' it. ForumConfig must be set before child controls are created.
        MyControl = CType(Page, Page).LoadControl(_ForumConfig.ValviNixSkin.Template & _Template)
        InitializeTemplate(MyControl)
        Me.Controls.Add(MyControl)
    End Sub

    Private Sub InitializeTemplate(ByVal Ctl As Control)
        Dim ValviNixHeader As Components.ValviNixHeader = New Components.ValviNixHeader
        Dim ValviNixHeaders As ValviNixHeaders = New ValviNixHeaders
        Dim MyRepeater As System.Web.UI.WebControls.Repeater


        ValviNixHeader.IxneTroColors = _ForumConfig.ValviNixSkin.IxneTroColors
        ValviNixHeader.UserID = _ForumConfig.ValviNixUser.UserID
        ValviNixHeader.ForumID = _ForumConfig.ForumID
        ValviNixHeader.Logo = _ForumConfig.CIxneTro.Default_Info(4)
        ValviNixHeader.SkinList = _ForumConfig.IIxneTroData.ValviNixForumSkinList
        ValviNixHeader.Master = _ForumConfig.ValviNixUser.Master

        ' Inside a forum (ForumID above zero) the banner is that forum's first ad; anywhere else
        ' it is the site's default ad.
        If _ForumConfig.ForumID > 0 Then
            ValviNixHeader.Banner = _ForumConfig.ValviNixForum.ForumAds(0)
        Else
            ValviNixHeader.Banner = _ForumConfig.CIxneTro.Default_Ads(0)
        End If

        ' A repeater binds to a collection, so the single header is wrapped in a list of one.
        ValviNixHeaders.Add(ValviNixHeader)
        ' The template needs a Repeater whose ID matches ControlName, which defaults to
        ' "ValviNixTop". If none is found, the next line fails with a null reference.
        MyRepeater = CType(Ctl.FindControl(_ControlName), System.Web.UI.WebControls.Repeater)
        MyRepeater.DataSource = ValviNixHeaders
        MyRepeater.DataBind()

        ValviNixHeader = Nothing
        ValviNixHeaders = Nothing
    End Sub

End Class
End Namespace
