Imports System.Web
Imports System.Web.UI.HtmlControls
Imports IxneTro.Components 
Imports IxneTro.Components.DataProvider
Imports IxneTro.Components.Utils

Namespace Controls
    '=================================================================
    '定义 类 'ValviNixHeader'
    '=================================================================
    Public Class ValviNixHeader
        Inherits System.Web.UI.Control
        Implements System.Web.UI.INamingContainer

        ''' <summary>
        ''' Title and CssPath are found by these IDs in the loaded template; both must exist, as
        ''' InitializeTemplate sets them without a check.
        ''' </summary>
        Private Title As HtmlGenericControl, CssPath As System.Web.UI.WebControls.Literal
        Private _Template As String, _State As String
        Private _ForumConfig As IxneTro.ValviNixCheck.ForumConfig
        Public WriteOnly Property Template() As String
            Set(ByVal Value As String)
                _Template = Value
            End Set

        End Property
        Public WriteOnly Property State() As String
            Set(ByVal Value As String)
                _State = Value
            End Set

        End Property
        Public WriteOnly Property ForumConfig() As IxneTro.ValviNixCheck.ForumConfig
            Set(ByVal Value As IxneTro.ValviNixCheck.ForumConfig)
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

            '将模板装入一个临时控件
            Dim Ctl As System.Web.UI.Control
            ' The template path is relative to the skin's template folder from the config.
            Ctl = Page.LoadControl(_ForumConfig.ValviNixSkin.Template & _Template)

            '对该控件进行初始化
            InitializeTemplate(Ctl)

            '加入到控件集合
            Me.Controls.Add(Ctl)


        End Sub

        ''' <summary>
        ''' InnerText encodes the title when rendered, so names with markup characters show as text.
        ''' </summary>
        Private Sub InitializeTemplate(ByVal Ctl As System.Web.UI.Control)

            Title = CType(Ctl.FindControl("Title"), HtmlGenericControl) : CssPath = CType(Ctl.FindControl("CssPath"), System.Web.UI.WebControls.Literal)
            ' The stylesheet link puts the skin's CssPath into the href attribute without
            ' encoding.
            CssPath.Text = "<link rel=""stylesheet"" href=""" & _ForumConfig.ValviNixSkin.CssPath & """ type=""text/css"">"
            ' The title is built in steps: site name, then "--" and the forum name when the
            ' config's ForumID is positive, then "--" and _State when not empty, e.g.
            ' "Site--Forum--Edit".
            Title.InnerText = _ForumConfig.CIxneTro.Default_Info(0)
            If _ForumConfig.ForumID > 0 Then Title.InnerText = Title.InnerText & "--" & _ForumConfig.ValviNixForum.ForumName
            ' An unset _State is Nothing, which VB string comparison treats as equal to "", so
            ' nothing is appended.
            If _State <> "" Then Title.InnerText = Title.InnerText & "--" & _State
        End Sub


    End Class
End Namespace
