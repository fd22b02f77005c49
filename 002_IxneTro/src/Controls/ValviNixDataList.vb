' Lists the data tables and handles adding a table and choosing the default one. Building the
' children loads a template, binds the Repeater whose ID equals ControlName to the caller's
' DataSource, and wires the Submit_Add and Submit_Default buttons. Each handler validates the
' posted input, calls the data layer and logs on success. It then ends with a Server.Transfer to
' the message page carrying the result. Because binding happens during child creation, DataSource
' must be assigned before anything builds the children.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports IxneTro.ValviNixCheck
Imports System.Web.HttpContext
Imports IxneTro.Utils.ManagePage

Namespace Controls

     Public Class ValviNixDataList
          Inherits Control
          Implements INamingContainer

          ''' <summary>
          ''' Instance field: each control reads the config assigned to it for its own request.
          ''' </summary>
          Private _ForumConfig As ForumConfig '论坛配置
          Private _Template As String = "Images/ValviNix/Template/ValviNixDataList.ascx" '模板路径
          ''' <summary>
          ''' Default ID of the Repeater looked up in the template; it must match the template's
          ''' Repeater ID.
          ''' </summary>
          Private _ControlName As String = "ValviNixDataList" '控件名称
          ''' <summary>
          ''' Bound only in InitializeTemplate, so a value assigned after the children exist does
          ''' not reach the Repeater.
          ''' </summary>
          Private _DataSource As IxneTro.Components.ValviNixLists '数据表
          Private ValviNixName As TextBox
          Private ValviNixReadMe As TextBox
          Private Submit_Default As Button '提交按钮
          Private Submit_Add As Button '提交按钮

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

          Public WriteOnly Property DataSource() As IxneTro.Components.ValviNixLists
               Set(ByVal Value As IxneTro.Components.ValviNixLists)
                    _DataSource = Value
               End Set
          End Property

          ''' <summary>
          ''' The template must contain ValviNixName, ValviNixReadMe, Submit_Default, Submit_Add and
          ''' a Repeater whose ID equals ControlName. If any is absent, FindControl returns Nothing
          ''' and InitializeTemplate throws.
          ''' </summary>
          Protected Overrides Sub CreateChildControls()

               Dim ctl As Control = Page.LoadControl(_Template)

               InitializeTemplate(ctl)

               controls.Add(ctl)

          End Sub

          Private Sub InitializeTemplate(ByVal Ctl As Control)

               ValviNixName = CType(Ctl.FindControl("ValviNixName"), TextBox)
               ValviNixReadMe = CType(Ctl.FindControl("ValviNixReadMe"), TextBox)
               Submit_Default = CType(Ctl.FindControl("Submit_Default"), Button)
               Submit_Add = CType(Ctl.FindControl("Submit_Add"), Button)

               AddHandler Submit_Default.Click, AddressOf Submit_Default_Click
               AddHandler Submit_Add.Click, AddressOf Submit_Add_Click

               Dim DataList As Repeater = CType(Ctl.FindControl(_ControlName), Repeater)

               DataList.DataSource = _DataSource
               DataList.DataBind()

          End Sub

          Sub Submit_Add_Click(ByVal sender As Object, ByVal e As EventArgs)

               Dim ValviNixErr As String
               Dim IsError As Boolean = False
               ' The full table list is fetched fresh for the duplicate check instead of reusing
               ' DataSource.
               Dim ValviNixLists As IxneTro.Components.ValviNixLists = _ForumConfig.IIxneTroData.ValviNixLists(), ValviNixList As IxneTro.Components.ValviNixList

               ' ValviNixErr starts as Nothing, which VB compares equal to "". So the first
               ' message found is assigned, and each later one is appended after a comma. With
               ' both fields blank, the result is the name message, a comma, then the description
               ' message.
               If ValviNixName.Text.Trim = "" Then
                    IsError = True
                    ValviNixErr = "数据表名不能为空，请输入数据表名。"
               End If

               If ValviNixReadMe.Text.Trim = "" Then
                    IsError = True
                    If ValviNixErr <> "" Then
                         ValviNixErr &= "," & "数据表介绍不能为空，请输入数据表介绍。"
                    Else
                         ValviNixErr = "数据表介绍不能为空，请输入数据表介绍。"
                    End If
               End If

               ' The duplicate check uses the name after the same trimming and quote removal
               ' applied on save. It stops at the first match.
               For i As Integer = 0 To ValviNixLists.Count - 1
                    ValviNixList = CType(ValviNixLists(i), IxneTro.Components.ValviNixList)
                    If ValviNixName.Text.Replace("'", "").Trim = ValviNixList.ValviNixName Then
                         IsError = True
                         If ValviNixErr <> "" Then
                              ValviNixErr &= "," & "此数据表已经存在，请选择其它数据表名。"
                         Else
                              ValviNixErr = "此数据表已经存在，请选择其它数据表名。"
                         End If
                         Exit For
                    End If
               Next

               ' Any error stops the add, and all collected messages go to the message page in a
               ' single transfer.
               If IsError Then
                    Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & ValviNixErr)
               Else
                    ValviNixList = New IxneTro.Components.ValviNixList
                    ValviNixList.ValviNixName = ValviNixName.Text.Replace("'", "").Trim
                    ValviNixList.ValviNixReadMe = ValviNixReadMe.Text.Replace("'", "").Trim
                    If _ForumConfig.IIxneTroData.ValviNix_AddValviNix(ValviNixList) Then
                         ' The log keeps the raw typed name, HTML-encoded, rather than the cleaned
                         ' form that was saved.
                         _ForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "添加数据表<b>" & HttpUtility.HtmlEncode(ValviNixName.Text) & "</b>", 1, _ForumConfig.ValviNixUser.UserName, Current.Request.CurrentExecutionFilePath)
                         Current.Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=添加数据表<b>" & MessageText(ValviNixName.Text) & "</b>成功！")
                    Else
                         Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=发生未知错误。,添加数据表<b>" & MessageText(ValviNixName.Text) & "</b>失败。")
                    End If
               End If
               ValviNixList = Nothing
               ValviNixLists = Nothing

          End Sub

          Sub Submit_Default_Click(ByVal sender As Object, ByVal e As EventArgs)

               Dim Request As HttpRequest = Current.Request

               ' Request.Form returns Nothing when no IsDefault field was posted, and Nothing
               ' equals "" here. So a missing choice and an empty one both take the error path.
               If Request.Form("IsDefault") = "" Then
                    Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=请选择你要设置的数据表。")
               Else
                    ' The posted IsDefault value goes to the data layer unchanged; only the log
                    ' and message copies are encoded.
                    If _ForumConfig.IIxneTroData.ValviNix_SetValviNixDefault(Request.Form("IsDefault")) Then
                         _ForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "设置默认数据表<b>" & HttpUtility.HtmlEncode(Request.Form("IsDefault")) & "</b>", 1, _ForumConfig.ValviNixUser.UserName, Current.Request.CurrentExecutionFilePath)
                         Current.Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=设置默认数据表<b>" & MessageText(Request.Form("IsDefault")) & "</b>成功！")
                    Else
                         Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=发生未知错误。,设置默认数据表<b>" & MessageText(Request.Form("IsDefault")) & "</b>失败。")
                    End If
               End If

          End Sub

          ''' <summary>
          ''' HTML-encodes first so markup in the value shows as text, then URL-encodes in the
          ''' request's encoding so characters like &amp; and ; do not split the query string. For
          ''' example, "a&amp;b" becomes "a&amp;amp;b" and then "a%26amp%3bb".
          ''' </summary>
          Private Shared Function MessageText(ByVal Value As String) As String
               Return HttpUtility.UrlEncode(HttpUtility.HtmlEncode(Value), Current.Request.ContentEncoding)
          End Function

     End Class

End Namespace
