' Shows and saves one group's set of 51 permission settings by loading an .ascx template and
' binding to its named child controls. The page must set ForumConfig, ControlType and DataSource
' before the children are built, because InitializeTemplate reads all three while binding.
' ShowValue spreads the comma-split DataSource over the controls; outside mode 4 it does so only
' on a first request. On postback, Submit_Click checks the mode's identifiers, joins the 51 values
' back into one comma string and passes it to ValviNix_SavePerss together with the mode and a
' TypeData string. Each path through Submit_Click ends in a Server.Transfer to
' ValviNix_Message.aspx carrying a success or error text.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Namespace Controls

''' <summary>
''' As an INamingContainer, this control prefixes the client IDs of the template's children with its
''' own ID, so FindControl on the template still finds them by their plain IDs.
''' </summary>
Public Class ValviNixPerss : Inherits System.Web.UI.Control : Implements System.Web.UI.INamingContainer

    ''' <summary>
    ''' Per instance, so a value set through ForumConfig is seen only by this instance of the
    ''' control.
    ''' </summary>
    Private _ForumConfig As ValviNixCheck.ForumConfig
    ''' <summary>
    ''' Loaded through Page.LoadControl in CreateChildControls, so a new Template value only takes
    ''' effect if it is set before the children are created.
    ''' </summary>
    Private _Template As String = "Images/ValviNix/Template/ValviNixPerss.ascx"
    ''' <summary>
    ''' Entries 0 to 50 feed the setting controls in ShowValue. Mode 3 also reads the last two
    ''' entries, and mode 4 reads entry 51 when there are exactly 52.
    ''' </summary>
    Private _DataSource() As String
    ''' <summary>
    ''' Chooses the mode that both InitializeTemplate and Submit_Click switch on; it defaults to 1.
    ''' Mode 2 works from a UserGradeID query value, mode 3 from UserGroupID, and mode 4 from posted
    ''' forum and group IDs.
    ''' </summary>
    Private _ControlType As Byte = 1

    ''' <summary>
    ''' Until this is set, EnsureChildControls does nothing, so no template is loaded and no field
    ''' below is bound.
    ''' </summary>
    Public WriteOnly Property ForumConfig() As ValviNixCheck.ForumConfig
        Set(ByVal Value As ValviNixCheck.ForumConfig)
            _ForumConfig = Value
        End Set
    End Property

    Public WriteOnly Property Template() As String
        Set(ByVal Value As String)
            _Template = Value
        End Set
    End Property

    ''' <summary>
    ''' Splits on every comma with no trimming, so "1,0,Name" gives three entries. A Nothing value
    ''' throws here.
    ''' </summary>
    Public WriteOnly Property DataSource() As String
        Set(ByVal Value As String)
            _DataSource = Value.Split(",")
        End Set
    End Property

    ''' <summary>
    ''' Must be set before the children are created, because InitializeTemplate reads it once while
    ''' binding.
    ''' </summary>
    Public WriteOnly Property ControlType() As Byte
        Set(ByVal Value As Byte)
            _ControlType = Value
        End Set
    End Property

    ''' <summary>
    ''' A postback looks up posted fields before the page's Load hands on the config; the
    ''' children wait for it, and the page reads their fields after Load.
    ''' </summary>
    Protected Overrides Sub EnsureChildControls()
        ' When ForumConfig is unset, the call returns without effect and can be repeated later;
        ' the base method itself builds the children only once.
        If Not _ForumConfig Is Nothing Then MyBase.EnsureChildControls()
    End Sub

    Protected Overrides Sub CreateChildControls()
        ' The template path is resolved by the page, and the loaded control is bound before it is
        ' added to the tree.
        Dim Ctl As Control = CType(Page, System.Web.UI.TemplateControl).LoadControl(_Template)
        InitializeTemplate(Ctl)
        ' Adding the template makes it catch up on the lifecycle stages this control has already
        ' reached, so its children then load posted data and view state.
        Controls.Add(Ctl)
    End Sub

    ''' <summary>
    ''' These are bound by ID in InitializeTemplate. Indices 8, 10, 11, 12, 44, 45, 46 and 48 are
    ''' text boxes and all the others are radio lists, a split that ShowValue and the joined string
    ''' in Submit_Click both follow.
    ''' </summary>
    Private UserGroupSetting0 As RadioButtonList
    Private UserGroupSetting1 As RadioButtonList
    Private UserGroupSetting2 As RadioButtonList
    Private UserGroupSetting3 As RadioButtonList
    Private UserGroupSetting4 As RadioButtonList
    Private UserGroupSetting5 As RadioButtonList
    Private UserGroupSetting6 As RadioButtonList
    Private UserGroupSetting7 As RadioButtonList
    Private UserGroupSetting8 As TextBox
    Private UserGroupSetting9 As RadioButtonList
    Private UserGroupSetting10 As TextBox
    Private UserGroupSetting11 As TextBox
    Private UserGroupSetting12 As TextBox
    Private UserGroupSetting13 As RadioButtonList
    Private UserGroupSetting14 As RadioButtonList
    Private UserGroupSetting15 As RadioButtonList
    Private UserGroupSetting16 As RadioButtonList
    Private UserGroupSetting17 As RadioButtonList
    Private UserGroupSetting18 As RadioButtonList
    Private UserGroupSetting19 As RadioButtonList
    Private UserGroupSetting20 As RadioButtonList
    Private UserGroupSetting21 As RadioButtonList
    Private UserGroupSetting22 As RadioButtonList
    Private UserGroupSetting23 As RadioButtonList
    Private UserGroupSetting24 As RadioButtonList
    Private UserGroupSetting25 As RadioButtonList
    Private UserGroupSetting26 As RadioButtonList
    Private UserGroupSetting27 As RadioButtonList
    Private UserGroupSetting28 As RadioButtonList
    Private UserGroupSetting29 As RadioButtonList
    Private UserGroupSetting30 As RadioButtonList
    Private UserGroupSetting31 As RadioButtonList
    Private UserGroupSetting32 As RadioButtonList
    Private UserGroupSetting33 As RadioButtonList
    Private UserGroupSetting34 As RadioButtonList
    Private UserGroupSetting35 As RadioButtonList
    Private UserGroupSetting36 As RadioButtonList
    Private UserGroupSetting37 As RadioButtonList
    Private UserGroupSetting38 As RadioButtonList
    Private UserGroupSetting39 As RadioButtonList
    Private UserGroupSetting40 As RadioButtonList
    Private UserGroupSetting41 As RadioButtonList
    Private UserGroupSetting42 As RadioButtonList
    Private UserGroupSetting43 As RadioButtonList
    Private UserGroupSetting44 As TextBox
    Private UserGroupSetting45 As TextBox
    Private UserGroupSetting46 As TextBox
    Private UserGroupSetting47 As RadioButtonList
    Private UserGroupSetting48 As TextBox
    Private UserGroupSetting49 As RadioButtonList
    Private UserGroupSetting50 As RadioButtonList
    ''' <summary>
    ''' Bound in every mode, because each mode attaches Submit_Click to it.
    ''' </summary>
    Private Submit As Button
    Private LitUserGroupName As Literal
    Private UserGroupName As TextBox
    Private HForumID As HtmlInputHidden
    Private HUserGroupID As HtmlInputHidden
    Private IsCustom As RadioButtonList
    ''' <summary>
    ''' Each lookup needs a template child with that exact ID. A missing child leaves the field
    ''' Nothing, and a child of a different type makes CType throw.
    ''' </summary>
    Private Sub InitializeTemplate(ByVal Ctl As Control)
        UserGroupSetting0 = CType(Ctl.FindControl("UserGroupSetting0"), RadioButtonList)
        UserGroupSetting1 = CType(Ctl.FindControl("UserGroupSetting1"), RadioButtonList)
        UserGroupSetting2 = CType(Ctl.FindControl("UserGroupSetting2"), RadioButtonList)
        UserGroupSetting3 = CType(Ctl.FindControl("UserGroupSetting3"), RadioButtonList)
        UserGroupSetting4 = CType(Ctl.FindControl("UserGroupSetting4"), RadioButtonList)
        UserGroupSetting5 = CType(Ctl.FindControl("UserGroupSetting5"), RadioButtonList)
        UserGroupSetting6 = CType(Ctl.FindControl("UserGroupSetting6"), RadioButtonList)
        UserGroupSetting7 = CType(Ctl.FindControl("UserGroupSetting7"), RadioButtonList)
        UserGroupSetting8 = CType(Ctl.FindControl("UserGroupSetting8"), TextBox)
        UserGroupSetting9 = CType(Ctl.FindControl("UserGroupSetting9"), RadioButtonList)
        UserGroupSetting10 = CType(Ctl.FindControl("UserGroupSetting10"), TextBox)
        UserGroupSetting11 = CType(Ctl.FindControl("UserGroupSetting11"), TextBox)
        UserGroupSetting12 = CType(Ctl.FindControl("UserGroupSetting12"), TextBox)
        UserGroupSetting13 = CType(Ctl.FindControl("UserGroupSetting13"), RadioButtonList)
        UserGroupSetting14 = CType(Ctl.FindControl("UserGroupSetting14"), RadioButtonList)
        UserGroupSetting15 = CType(Ctl.FindControl("UserGroupSetting15"), RadioButtonList)
        UserGroupSetting16 = CType(Ctl.FindControl("UserGroupSetting16"), RadioButtonList)
        UserGroupSetting17 = CType(Ctl.FindControl("UserGroupSetting17"), RadioButtonList)
        UserGroupSetting18 = CType(Ctl.FindControl("UserGroupSetting18"), RadioButtonList)
        UserGroupSetting19 = CType(Ctl.FindControl("UserGroupSetting19"), RadioButtonList)
        UserGroupSetting20 = CType(Ctl.FindControl("UserGroupSetting20"), RadioButtonList)
        UserGroupSetting21 = CType(Ctl.FindControl("UserGroupSetting21"), RadioButtonList)
        UserGroupSetting22 = CType(Ctl.FindControl("UserGroupSetting22"), RadioButtonList)
        UserGroupSetting23 = CType(Ctl.FindControl("UserGroupSetting23"), RadioButtonList)
        UserGroupSetting24 = CType(Ctl.FindControl("UserGroupSetting24"), RadioButtonList)
        UserGroupSetting25 = CType(Ctl.FindControl("UserGroupSetting25"), RadioButtonList)
        UserGroupSetting26 = CType(Ctl.FindControl("UserGroupSetting26"), RadioButtonList)
        UserGroupSetting27 = CType(Ctl.FindControl("UserGroupSetting27"), RadioButtonList)
        UserGroupSetting28 = CType(Ctl.FindControl("UserGroupSetting28"), RadioButtonList)
        UserGroupSetting29 = CType(Ctl.FindControl("UserGroupSetting29"), RadioButtonList)
        UserGroupSetting30 = CType(Ctl.FindControl("UserGroupSetting30"), RadioButtonList)
        UserGroupSetting31 = CType(Ctl.FindControl("UserGroupSetting31"), RadioButtonList)
        UserGroupSetting32 = CType(Ctl.FindControl("UserGroupSetting32"), RadioButtonList)
        UserGroupSetting33 = CType(Ctl.FindControl("UserGroupSetting33"), RadioButtonList)
        UserGroupSetting34 = CType(Ctl.FindControl("UserGroupSetting34"), RadioButtonList)
        UserGroupSetting35 = CType(Ctl.FindControl("UserGroupSetting35"), RadioButtonList)
        UserGroupSetting36 = CType(Ctl.FindControl("UserGroupSetting36"), RadioButtonList)
        UserGroupSetting37 = CType(Ctl.FindControl("UserGroupSetting37"), RadioButtonList)
        UserGroupSetting38 = CType(Ctl.FindControl("UserGroupSetting38"), RadioButtonList)
        UserGroupSetting39 = CType(Ctl.FindControl("UserGroupSetting39"), RadioButtonList)
        UserGroupSetting40 = CType(Ctl.FindControl("UserGroupSetting40"), RadioButtonList)
        UserGroupSetting41 = CType(Ctl.FindControl("UserGroupSetting41"), RadioButtonList)
        UserGroupSetting42 = CType(Ctl.FindControl("UserGroupSetting42"), RadioButtonList)
        UserGroupSetting43 = CType(Ctl.FindControl("UserGroupSetting43"), RadioButtonList)
        UserGroupSetting44 = CType(Ctl.FindControl("UserGroupSetting44"), TextBox)
        UserGroupSetting45 = CType(Ctl.FindControl("UserGroupSetting45"), TextBox)
        UserGroupSetting46 = CType(Ctl.FindControl("UserGroupSetting46"), TextBox)
        UserGroupSetting47 = CType(Ctl.FindControl("UserGroupSetting47"), RadioButtonList)
        UserGroupSetting48 = CType(Ctl.FindControl("UserGroupSetting48"), TextBox)
        UserGroupSetting49 = CType(Ctl.FindControl("UserGroupSetting49"), RadioButtonList)
        UserGroupSetting50 = CType(Ctl.FindControl("UserGroupSetting50"), RadioButtonList)
        Submit = CType(Ctl.FindControl("Submit"), Button)

        ' Each mode binds only the extra controls it uses; mode 2 needs none beyond the settings.
        Select Case _ControlType
            Case 1
                ' Mode 1 needs only the name box, which Submit_Click reads as the new group's
                ' name.
                UserGroupName = CType(Ctl.FindControl("UserGroupName"), TextBox)
            Case 3
                LitUserGroupName = CType(Ctl.FindControl("LitUserGroupName"), Literal)
                UserGroupName = CType(Ctl.FindControl("UserGroupName"), TextBox)
                ' On a postback the name box keeps its posted text, so the text is filled from
                ' DataSource only on the first request.
                If Page.IsPostBack = False Then
                    ' For example, a DataSource ending in ",9,Mods" shows "Mods" in both controls
                    ' and leaves the box enabled, while one ending in ",3,Guests" disables it,
                    ' because 3 is below 8.
                    LitUserGroupName.Text = _DataSource(_DataSource.Length - 1)
                    UserGroupName.Text = _DataSource(_DataSource.Length - 1)
                    ' The cutoff matches Submit_Click, which asks for and saves a name only when
                    ' the group ID is above 7.
                    If CType(_DataSource(_DataSource.Length - 2), Integer) < 8 Then
                        UserGroupName.Enabled = False
                    End If
                End If
            Case 4
                ' Mode 4 takes both IDs from posted form fields, not from the query string. A
                ' non-numeric value makes CType throw.
                Dim ForumID As Integer = CType(System.Web.HttpContext.Current.Request.Form("ForumID"), Integer)
                Dim UserGroupID As Integer = CType(System.Web.HttpContext.Current.Request.Form("UserGroupID"), Integer)
                LitUserGroupName = CType(Ctl.FindControl("LitUserGroupName"), Literal)
                ' Shows the forum name looked up by ID, then a separator and the group ID.
                LitUserGroupName.Text = _ForumConfig.IIxneTroData.GetSignerForum(ForumID).ForumName & ">> 用户组ID：" & UserGroupID
                IsCustom = CType(Ctl.FindControl("IsCustom"), RadioButtonList)
                HForumID = CType(Ctl.FindControl("HForumID"), HtmlInputHidden)
                ' The IDs are copied into hidden fields so that the Submit postback carries them
                ' back, and Submit_Click validates them from there.
                HForumID.Value = ForumID
                HUserGroupID = CType(Ctl.FindControl("HUserGroupID"), HtmlInputHidden)
                HUserGroupID.Value = UserGroupID
                ' Without a DataSource, mode 4 leaves IsCustom and every setting at the template's
                ' defaults.
                If IsNothing(_DataSource) = False Then
                    ' Only a 52-entry source carries the IsCustom flag. For example, entry 51 of
                    ' "1" selects item 1, and any other value, or any other length, selects item
                    ' 0.
                    If _DataSource.Length = 52 Then
                        If _DataSource(51) = "1" Then
                            IsCustom.Items(1).Selected = True
                        Else
                            IsCustom.Items(0).Selected = True
                        End If
                    Else
                        IsCustom.Items(0).Selected = True
                    End If
                    ' In mode 4, ShowValue depends only on whether DataSource is set, not on
                    ' IsPostBack.
                    ShowValue()
                End If
                ' Mode 4 attaches the handler on every request, first ones included.
                AddHandler Submit.Click, AddressOf Me.Submit_Click
        End Select
        ' In the other modes, a postback wires the save handler and a first request fills the
        ' controls. The handler is wired during CreateChildControls, so it must run before
        ' postback events are raised.
        If _ControlType <> 4 Then
            If Page.IsPostBack Then
                AddHandler Submit.Click, AddressOf Me.Submit_Click
            Else
                ShowValue()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Needs at least 51 entries, and any fewer throws IndexOutOfRangeException. Radio lists take
    ''' the item that CheckValue picks, and text boxes take the raw entry text.
    ''' </summary>
    Private Sub ShowValue()
        UserGroupSetting0.Items(CheckValue(0)).Selected = True
        UserGroupSetting1.Items(CheckValue(1)).Selected = True
        UserGroupSetting2.Items(CheckValue(2)).Selected = True
        UserGroupSetting3.Items(CheckValue(3)).Selected = True
        UserGroupSetting4.Items(CheckValue(4)).Selected = True
        UserGroupSetting5.Items(CheckValue(5)).Selected = True
        UserGroupSetting6.Items(CheckValue(6)).Selected = True
        UserGroupSetting7.Items(CheckValue(7)).Selected = True
        UserGroupSetting8.Text = _DataSource(8)
        UserGroupSetting9.Items(CheckValue(9)).Selected = True
        UserGroupSetting10.Text = _DataSource(10)
        UserGroupSetting11.Text = _DataSource(11)
        UserGroupSetting12.Text = _DataSource(12)
        UserGroupSetting13.Items(CheckValue(13)).Selected = True
        UserGroupSetting14.Items(CheckValue(14)).Selected = True
        UserGroupSetting15.Items(CheckValue(15)).Selected = True
        UserGroupSetting16.Items(CheckValue(16)).Selected = True
        UserGroupSetting17.Items(CheckValue(17)).Selected = True
        UserGroupSetting18.Items(CheckValue(18)).Selected = True
        UserGroupSetting19.Items(CheckValue(19)).Selected = True
        UserGroupSetting20.Items(CheckValue(20)).Selected = True
        UserGroupSetting21.Items(CheckValue(21)).Selected = True
        UserGroupSetting22.Items(CheckValue(22)).Selected = True
        UserGroupSetting23.Items(CheckValue(23)).Selected = True
        UserGroupSetting24.Items(CheckValue(24)).Selected = True
        UserGroupSetting25.Items(CheckValue(25)).Selected = True
        UserGroupSetting26.Items(CheckValue(26)).Selected = True
        UserGroupSetting27.Items(CheckValue(27)).Selected = True
        UserGroupSetting28.Items(CheckValue(28)).Selected = True
        UserGroupSetting29.Items(CheckValue(29)).Selected = True
        UserGroupSetting30.Items(CheckValue(30)).Selected = True
        UserGroupSetting31.Items(CheckValue(31)).Selected = True
        UserGroupSetting32.Items(CheckValue(32)).Selected = True
        UserGroupSetting33.Items(CheckValue(33)).Selected = True
        UserGroupSetting34.Items(CheckValue(34)).Selected = True
        UserGroupSetting35.Items(CheckValue(35)).Selected = True
        UserGroupSetting36.Items(CheckValue(36)).Selected = True
        UserGroupSetting37.Items(CheckValue(37)).Selected = True
        UserGroupSetting38.Items(CheckValue(38)).Selected = True
        UserGroupSetting39.Items(CheckValue(39)).Selected = True
        UserGroupSetting40.Items(CheckValue(40)).Selected = True
        UserGroupSetting41.Items(CheckValue(41)).Selected = True
        UserGroupSetting42.Items(CheckValue(42)).Selected = True
        UserGroupSetting43.Items(CheckValue(43)).Selected = True
        UserGroupSetting44.Text = _DataSource(44)
        UserGroupSetting45.Text = _DataSource(45)
        UserGroupSetting46.Text = _DataSource(46)
        UserGroupSetting47.Items(CheckValue(47)).Selected = True
        UserGroupSetting48.Text = _DataSource(48)
        UserGroupSetting49.Items(CheckValue(49)).Selected = True
        UserGroupSetting50.Items(CheckValue(50)).Selected = True
    End Sub
    ''' <summary>
    ''' Maps a stored "1" to item index 0 and any other number to index 1. For example, "1" gives 0,
    ''' while "0" or "2" gives 1. A non-numeric entry makes CType throw.
    ''' </summary>
    Private Function CheckValue(ByVal i As Integer) As Integer
        If CType(_DataSource(i), Integer) = 1 Then
            Return 0
        Else
            Return 1
        End If
    End Function
    ''' <summary>
    ''' Checks the mode's identifiers and, if they pass, saves all 51 settings with one call to
    ''' ValviNix_SavePerss. Every branch ends in a Server.Transfer, which ends processing of this
    ''' request.
    ''' </summary>
    Public Sub Submit_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ErrMsg As String
        Dim Err As Boolean = False
        Dim LogText, TypeData As String
        Select Case _ControlType
            Case 1      '添加新用户组
                LogText = "添加论坛用户组"
                ' Trim makes a name of only spaces count as empty.
                If UserGroupName.Text.Trim() = "" Then
                    Err = True
                    ErrMsg = "用户组名称不能为空，请输入用户组名称。"
                Else
                    ' Apostrophes are removed before the name goes into TypeData.
                    TypeData = UserGroupName.Text.Replace("'", "").Trim()
                End If
            Case 2      '更新用户等级
                ' An empty UserGradeID and one that fails ValviNixIsInteger get the same message.
                If System.Web.HttpContext.Current.Request.QueryString("UserGradeID") = "" Then
                    Err = True
                    ErrMsg = "请指定正确的参数。"
                ElseIf _ForumConfig.ValviNixIsInteger(System.Web.HttpContext.Current.Request.QueryString("UserGradeID")) = False Then
                    Err = True
                    ErrMsg = "请指定正确的参数。"
                Else
                    TypeData = System.Web.HttpContext.Current.Request.QueryString("UserGradeID")
                    LogText = "更新论坛用户等级<b>" & System.Web.HttpContext.Current.Request.QueryString("UserGradeID") & "</b>"
                End If
            Case 3      '更新原有用户组
                If System.Web.HttpContext.Current.Request.QueryString("UserGroupID") = "" Then
                    Err = True
                    ErrMsg = "请指定正确的参数。"
                ElseIf _ForumConfig.ValviNixIsInteger(System.Web.HttpContext.Current.Request.QueryString("UserGroupID")) = False Then
                    Err = True
                    ErrMsg = "请指定正确的参数。"
                Else
                    ' Groups 7 and below skip the name check, matching the name box that
                    ' InitializeTemplate disables for IDs below 8.
                    If CType(System.Web.HttpContext.Current.Request.QueryString("UserGroupID"), Integer) > 7 Then
                        If UserGroupName.Text.Trim() = "" Then
                            Err = True
                            ErrMsg = "用户组名称不能为空，请输入用户组名称。"
                        End If
                    End If
                    ' TypeData carries the grade ID in mode 2 and the group ID in mode 3, above ID 7
                    ' followed by "|" and the new name. It carries the group name in mode 1 and the
                    ' packed string in mode 4.
                    TypeData = System.Web.HttpContext.Current.Request.QueryString("UserGroupID")
                    ' For example, UserGroupID=9 with the name "Mods" gives "9|Mods", while
                    ' UserGroupID=3 stays "3".
                    If CType(TypeData, Integer) > 7 Then TypeData &= "|" & UserGroupName.Text.Replace("'", "").Trim()
                    ' The name for the log comes from the UserGroupName query value, HTML-encoded
                    ' because LogText embeds <b> markup.
                    LogText = "更新用户组<b>" & System.Web.HttpContext.Current.Server.HtmlEncode(System.Web.HttpContext.Current.Request.QueryString("UserGroupName")) & "</b>"
                End If
            Case 4      '论坛权限设置
                ' Each hidden ID must be non-empty and pass ValviNixIsInteger, and the first
                ' failure gives the shared message.
                If HForumID.Value = "" Then
                    Err = True
                    ErrMsg = "请指定正确的参数。"
                ElseIf _ForumConfig.ValviNixIsInteger(HForumID.Value) = False Then
                    Err = True
                    ErrMsg = "请指定正确的参数。"
                ElseIf HUserGroupID.Value = "" Then
                    Err = True
                    ErrMsg = "请指定正确的参数。"
                ElseIf _ForumConfig.ValviNixIsInteger(HUserGroupID.Value) = False Then
                    Err = True
                    ErrMsg = "请指定正确的参数。"
                Else
                    ' For example, group 12, IsCustom value "1" and forum 5 give "12|1|5".
                    TypeData = HUserGroupID.Value & "|" & IsCustom.SelectedValue & "|" & HForumID.Value
                    LogText = "设置用户组<b>[" & HUserGroupID.Value & "]</b>在版面<b>[" & _ForumConfig.IIxneTroData.GetSignerForum(CType(HForumID.Value, Integer)).ForumName & "]</b>的权限"
                End If
        End Select
        If Err = True Then
            ' On any error the settings are not saved and no log entry is written.
            System.Web.HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & ErrMsg)
        Else
            ' Values are joined in index order 0 to 50, which is the same order ShowValue reads
            ' them back. That gives 51 values and 50 commas. Commas are removed from text settings
            ' so that no later position shifts.
            Dim Perss As String = UserGroupSetting0.SelectedValue & "," & UserGroupSetting1.SelectedValue & "," & UserGroupSetting2.SelectedValue & "," & UserGroupSetting3.SelectedValue & "," _
                                & UserGroupSetting4.SelectedValue & "," & UserGroupSetting5.SelectedValue & "," & UserGroupSetting6.SelectedValue & "," & UserGroupSetting7.SelectedValue & "," _
                                & UserGroupSetting8.Text.Replace(",", "") & "," & UserGroupSetting9.SelectedValue & "," _
                                & UserGroupSetting10.Text.Replace(",", "") & "," & UserGroupSetting11.Text.Replace(",", "") & "," & UserGroupSetting12.Text.Replace(",", "") & "," _
                                & UserGroupSetting13.SelectedValue & "," & UserGroupSetting14.SelectedValue & "," & UserGroupSetting15.SelectedValue & "," & UserGroupSetting16.SelectedValue & "," _
                                & UserGroupSetting17.SelectedValue & "," & UserGroupSetting18.SelectedValue & "," & UserGroupSetting19.SelectedValue & "," & UserGroupSetting20.SelectedValue & "," _
                                & UserGroupSetting21.SelectedValue & "," & UserGroupSetting22.SelectedValue & "," & UserGroupSetting23.SelectedValue & "," & UserGroupSetting24.SelectedValue & "," _
                                & UserGroupSetting25.SelectedValue & "," & UserGroupSetting26.SelectedValue & "," & UserGroupSetting27.SelectedValue & "," & UserGroupSetting28.SelectedValue & "," _
                                & UserGroupSetting29.SelectedValue & "," & UserGroupSetting30.SelectedValue & "," & UserGroupSetting31.SelectedValue & "," & UserGroupSetting32.SelectedValue & "," _
                                & UserGroupSetting33.SelectedValue & "," & UserGroupSetting34.SelectedValue & "," & UserGroupSetting35.SelectedValue & "," & UserGroupSetting36.SelectedValue & "," _
                                & UserGroupSetting37.SelectedValue & "," & UserGroupSetting38.SelectedValue & "," & UserGroupSetting39.SelectedValue & "," & UserGroupSetting40.SelectedValue & "," _
                                & UserGroupSetting41.SelectedValue & "," & UserGroupSetting42.SelectedValue & "," & UserGroupSetting43.SelectedValue & "," _
                                & UserGroupSetting44.Text.Replace(",", "") & "," & UserGroupSetting45.Text.Replace(",", "") & "," & UserGroupSetting46.Text.Replace(",", "") & "," & UserGroupSetting47.SelectedValue & "," _
                                & UserGroupSetting48.Text.Replace(",", "") & "," & UserGroupSetting49.SelectedValue & "," & UserGroupSetting50.SelectedValue
            ' A return of 0 is taken as success, and any other value leads to the failure message.
            Dim i As Integer = _ForumConfig.IIxneTroData.ValviNix_SavePerss(_ControlType, Perss, TypeData)
            If i = 0 Then
                ' The log entry records LogText, the current user's name and the path of the
                ' executing page.
                _ForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, LogText, 1, _ForumConfig.ValviNixUser.UserName, System.Web.HttpContext.Current.Request.CurrentExecutionFilePath)
                ' LogText is URL-encoded because it carries markup and non-ASCII text into the
                ' query string.
                System.Web.HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=" & System.Web.HttpContext.Current.Server.UrlEncode(LogText) & "成功！")
            Else
                ' The failure message keeps LogText so that the message page names the action that
                ' failed.
                System.Web.HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=发生未知错误。," & System.Web.HttpContext.Current.Server.UrlEncode(LogText) & "失败。")
            End If
        End If
    End Sub
End Class

End Namespace
