' Shows the masters of one forum. When its children are built, it loads a template and binds the
' Repeater whose ID equals ControlName to ValviNix_ForumMasterList for the ForumID query value.
' Child creation waits until ForumConfig is set, because the binding reads the data layer from it.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports IxneTro.ValviNixCheck
Imports System.Web.HttpContext
Imports IxneTro.Utils.ManagePage

Namespace Controls

     Public Class ValviNixForumMaster
          Inherits Control
          Implements INamingContainer

          Private _ForumConfig As ForumConfig '论坛配置
          Private _Template As String = "Images/ValviNix/Template/ValviNixForumMaster.ascx" '模板路径
          ''' <summary>
          ''' The template must contain a Repeater with this ID, or FindControl returns Nothing and
          ''' the binding throws.
          ''' </summary>
          Private _ControlName As String = "ValviNixForumMaster" '控件名称
          Public WriteOnly Property ForumConfig() As ForumConfig
               Set(ByVal Value As ForumConfig)
                    _ForumConfig = Value
               End Set
          End Property

          Public WriteOnly Property Template() As String
               Set(ByVal Value As String)
                    _Template = Value
               End Set
          End Property

          Public WriteOnly Property [ControlName]() As String
               Set(ByVal Value As String)
                    _ControlName = Value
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

               Dim ctl As Control = Page.LoadControl(_Template)

               InitializeTemplate(ctl)

               controls.Add(ctl)

          End Sub

          Private Sub InitializeTemplate(ByVal Ctl As Control)

               Dim DataList As Repeater = CType(Ctl.FindControl(_ControlName), Repeater)

               ' ForumID must be numeric, since CInt throws on other text. The list is bound once
               ' per build, so it reflects the data at child-creation time.
               DataList.DataSource = _ForumConfig.IIxneTroData.ValviNix_ForumMasterList(CInt(Current.Request.QueryString("ForumID")))
               DataList.DataBind()

          End Sub

     End Class

End Namespace
