' Shows and saves the permission set of one administrator, chosen by the AdminID query value. When
' its children are built, it loads a template and fills the AdminPress literal with one checkbox
' per menu entry. A box is ticked when that entry's key is in the admin's comma-separated
' AdminFlag, and the Submit button is wired up. On postback, Submit_Click reloads the same admin
' and rebuilds AdminFlag from the ticked boxes. It then saves the result, logs it and transfers to
' the message page. Both paths read ForumConfig, so it must be set before the children are built.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports IxneTro.ValviNixCheck
Imports System.Web.HttpContext
Imports IxneTro.Utils.ManagePage

Namespace Controls

     Public Class ValviNixAdminPress
          Inherits Control
          Implements INamingContainer

          ''' <summary>
          ''' Source of IIxneTroData and ValviNixUser for both the lookup in InitializeTemplate and
          ''' the save in Submit_Click.
          ''' </summary>
          Private _ForumConfig As ForumConfig '论坛配置
          ''' <summary>
          ''' Resolved by Page.LoadControl. The template must hold a Literal with ID AdminPress and
          ''' a Button with ID Submit, or InitializeTemplate throws on a Nothing reference.
          ''' </summary>
          Private _Template As String = "Images/ValviNix/Template/ValviNix_AdminPress.ascx" '模板路径
          Private AdminPress As Literal '输出
          Private Submit As Button '提交数据按钮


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

          ''' <summary>
          ''' A postback looks up posted fields before the page's Load hands on the config; the
          ''' children wait for it, and the page reads their fields after Load.
          ''' </summary>
          Protected Overrides Sub EnsureChildControls()
              If Not _ForumConfig Is Nothing Then MyBase.EnsureChildControls()
          End Sub

          Protected Overrides Sub CreateChildControls()

               Dim Ctl As Control = Page.LoadControl(_Template)

               InitializeTemplate(Ctl)

               controls.Add(Ctl)

          End Sub

          Private Sub InitializeTemplate(ByVal Ctl As Control)

               AdminPress = CType(Ctl.FindControl("AdminPress"), Literal)
               Submit = CType(Ctl.FindControl("Submit"), Button)

               ' A non-numeric AdminID makes CInt throw. A returned admin whose AdminID is 0 is
               ' treated as no such admin.
               Dim Admin As IxneTro.Components.ValviNixAdmin = _ForumConfig.IIxneTroData.ValviNix_GetSingerAdmin(CInt(HttpContext.Current.Request.QueryString("AdminID")))
               With Admin
                    If .AdminID = 0 Then
                         Admin = Nothing
                         ' Server.Transfer ends the current request, so the Submit handler is not
                         ' wired on this path.
                         HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=暂时没有你要找的数据。")
                    Else
                         Dim i As Integer
                         ' The loop keeps the list's order. An entry with MenuDepth 0 renders as a
                         ' bold heading; any other depth renders as a checkbox named AdminFlag
                         ' whose value is the MenuKey.
                         Dim ValviNixMenus As IxneTro.Components.ValviNixMenus = _ForumConfig.IIxneTroData.ValviNixMenuList(0), ValviNixMenu As IxneTro.Components.ValviNixMenu

                         For i = 0 To ValviNixMenus.Count - 1
                              ValviNixMenu = CType(ValviNixMenus(i), IxneTro.Components.ValviNixMenu)
                              ' The first entry assigns Text instead of appending, so earlier
                              ' markup is replaced rather than doubled. Later headings get two
                              ' line breaks before them.
                              If i = 0 Then
                                   If ValviNixMenu.MenuDepth = 0 Then
                                        AdminPress.Text = "<b>" & ValviNixMenu.MenuName & "</b><br>"
                                   Else
                                        ' Both sides are wrapped in commas so only whole keys
                                        ' match. With AdminFlag "0,3,12", key 12 finds ",12," in
                                        ' ",0,3,12,", while key 1 finds no ",1," and stays
                                        ' unticked.
                                        If ("," & Admin.AdminFlag & ",").IndexOf("," & ValviNixMenu.MenuKey.ToString & ",") > -1 Then
                                             AdminPress.Text = "<input type=""checkbox"" name=""AdminFlag""  value=""" & ValviNixMenu.MenuKey & """ checked>（权限：" & ValviNixMenu.MenuKey & "）<a href=""" & ValviNixMenu.MenuUrl & """>" & ValviNixMenu.MenuName & "</a>&nbsp;&nbsp;"
                                        Else
                                             AdminPress.Text = "<input type=""checkbox"" name=""AdminFlag""  value=""" & ValviNixMenu.MenuKey & """>（权限：" & ValviNixMenu.MenuKey & "）<a href=""" & ValviNixMenu.MenuUrl & """>" & ValviNixMenu.MenuName & "</a>&nbsp;&nbsp;"
                                        End If
                                   End If
                              Else
                                   If ValviNixMenu.MenuDepth = 0 Then
                                        AdminPress.Text &= "<br><br><b>" & ValviNixMenu.MenuName & "</b><br>"
                                   Else
                                        If ("," & Admin.AdminFlag & ",").IndexOf("," & ValviNixMenu.MenuKey.ToString & ",") > -1 Then
                                             AdminPress.Text &= "<input type=""checkbox"" name=""AdminFlag""  value=""" & ValviNixMenu.MenuKey & """ checked>（权限：" & ValviNixMenu.MenuKey & "）<a href=""" & ValviNixMenu.MenuUrl & """>" & ValviNixMenu.MenuName & "</a>&nbsp;&nbsp;"
                                        Else
                                             AdminPress.Text &= "<input type=""checkbox"" name=""AdminFlag""  value=""" & ValviNixMenu.MenuKey & """>（权限：" & ValviNixMenu.MenuKey & "）<a href=""" & ValviNixMenu.MenuUrl & """>" & ValviNixMenu.MenuName & "</a>&nbsp;&nbsp;"
                                        End If
                                   End If
                              End If
                         Next
                         Admin = Nothing
                         ValviNixMenu = Nothing
                         ValviNixMenus = Nothing
                    End If
               End With
               ' The handler is attached each time the children are built; a postback Click
               ' reaches Submit_Click only if this ran before postback events.
               AddHandler Submit.Click, AddressOf Submit_Click

          End Sub

          Public Sub Submit_Click(ByVal sender As Object, ByVal e As EventArgs)

               ' The admin is fetched again from the current AdminID query value instead of being
               ' kept from the build, so the save targets the row named in this request.
               Dim Admin As IxneTro.Components.ValviNixAdmin = _ForumConfig.IIxneTroData.ValviNix_GetSingerAdmin(CInt(HttpContext.Current.Request.QueryString("AdminID")))
               With Admin
                    If .AdminID = 0 Then
                         Admin = Nothing
                         HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=暂时没有你要找的数据。")
                    Else
                         ' The new list always starts with "0", so a save with no box ticked
                         ' stores just "0".
                         .AdminFlag = "0"
                         ' Checkboxes sharing the name AdminFlag post their values joined by
                         ' commas. Ticking keys 3 and 12 posts "3,12", which becomes "0,3,12"
                         ' after apostrophes, spaces and every ",0" sequence are removed.
                         If HttpContext.Current.Request.Form("AdminFlag") <> "" Then
                              .AdminFlag &= "," & HttpContext.Current.Request.Form("AdminFlag").Replace("'", "").Replace(" ", "").Replace(",0", "")
                         End If
                         ' When the edited admin is the signed-in user, the session copy of
                         ' AdminFlag is replaced too, so it follows the new value at once.
                         If .FrontUser = _ForumConfig.ValviNixUser.UserName Then
                              HttpContext.Current.Session("AdminFlag") = .AdminFlag
                         End If
                         ' The log entry is written only after a successful save. Either outcome
                         ' ends the request with a transfer to the message page: MessageType 1 for
                         ' success, 0 for failure.
                         If _ForumConfig.IIxneTroData.ValviNix_SaveAdminPress(.AdminID, .AdminFlag) Then
                              _ForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "更新管理员<b>" & .AdminName & "</b>的权限", 1, _ForumConfig.ValviNixUser.UserName, HttpContext.Current.Request.CurrentExecutionFilePath)
                              HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=更新管理员<b>" & .AdminName & "</b>的权限成功！")
                         Else
                              HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=发生未知错误。,更新管理员<b>" & .AdminName & "</b>的权限失败。")
                         End If
                         Admin = Nothing
                    End If
               End With
          End Sub
     End Class

End Namespace
