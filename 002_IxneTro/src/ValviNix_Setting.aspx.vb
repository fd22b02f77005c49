Imports System
Imports System.Data.SqlClient

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Public Class ValviNix_Setting
    Inherits System.Web.UI.Page


#Region "Web 窗体设计程序生成的代码"

    '该调用是 Web 窗体设计程序所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Container for every input on the page; Page_Load hides it by default and shows it only on a
    ''' first, authorised request, so a postback or a rejected request renders none of the fields.
    ''' </summary>
    Protected WithEvents TableSetting As System.Web.UI.HtmlControls.HtmlTable
    ''' <summary>
    ''' Default_Setting0 to Default_Setting49 are numbered to match index n of the stored
    ''' Default_Setting values. ShowInfo selects an item in each list control and fills the Text of
    ''' each text box. SaveDefaultInfo reads them back from Request.Form under these same names, so
    ''' renaming a control or changing its number moves or empties its slot in the saved string.
    ''' </summary>
    Protected WithEvents Default_Setting0 As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Default_Setting1 As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Default_Setting2 As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Default_Setting3 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_Setting6 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_Setting4 As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Default_Setting5 As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Default_Setting7 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_Setting8 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_Setting9 As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Default_Setting10 As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Default_Setting11 As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Default_Setting12 As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Default_Setting13 As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Default_Setting14 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_Setting15 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_Setting16 As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Default_Setting17 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_Setting18 As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Default_Setting19 As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Default_Setting20 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_Setting21 As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Default_Setting22 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_Setting23 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_Setting24 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_Setting25 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_Setting26 As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Default_Setting27 As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Default_Setting28 As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Default_Setting29 As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Default_Setting30 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_Setting31 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_Setting32 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_Setting33 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_Setting34 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_Setting35 As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Default_Setting36 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_Setting37 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_Setting38 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_Setting39 As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Default_Setting40 As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Default_Setting41 As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Default_Setting42 As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Default_Setting43 As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Default_Setting44 As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Default_Setting45 As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Default_Setting46 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_Setting47 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_Setting48 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_Setting49 As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' The ten notice texts, index n matching Default_Info(n); they are saved in that order as one
    ''' comma-joined string.
    ''' </summary>
    Protected WithEvents Default_Info0 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_Info1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_Info2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_Info3 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_Info4 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_Info5 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_Info6 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_Info7 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_Info8 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_Info9 As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Statistics shown from the data layer's base info and, on save, parsed back with CInt, or
    ''' CDate for MaxOnlineDate, so each box must hold a value those conversions accept.
    ''' </summary>
    Protected WithEvents UserCount As System.Web.UI.WebControls.TextBox
    Protected WithEvents TopicCount As System.Web.UI.WebControls.TextBox
    Protected WithEvents PostCount As System.Web.UI.WebControls.TextBox
    Protected WithEvents MaxPostCount As System.Web.UI.WebControls.TextBox
    Protected WithEvents MaxOnline As System.Web.UI.WebControls.TextBox
    Protected WithEvents MaxOnlineDate As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Saved as whole strings without the comma removal applied to settings and notices, because
    ''' each is stored in a field of its own.
    ''' </summary>
    Protected WithEvents Default_ForumStop As System.Web.UI.WebControls.TextBox
    Protected WithEvents Default_Copyright As System.Web.UI.WebControls.TextBox

    '注意: 以下占位符声明是 Web 窗体设计程序所必需的。
    '不要删除或移动它。
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: 该方法调用是 Web 窗体设计程序所必需的
        '不要使用代码编辑器修改它。
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Runs the whole request: response caching is turned off, the user is checked, and then either
    ''' the display path or the save path runs, chosen by IsPostBack.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A negative expiry, an absolute expiry of the current time and no-cache together keep the
        ' browser and proxies from serving an old copy, so the form always shows the values stored
        ' now.
        Response.Expires = -1
        Response.ExpiresAbsolute = Now
        Response.CacheControl = "no-cache"

        TableSetting.Visible = False

        ' One config object per request supplies the current settings (CIxneTro), the data calls
        ' (IIxneTroData) and the current user, and is passed on to ShowInfo or SaveDefaultInfo.
        Dim ValviNixForumConfig As New ValviNixCheck.ForumConfig("未知")

        ' Because Or does not short-circuit, ValviNixChkMaster runs even when the user is not a
        ' master. It receives the raw URL with single quotes removed and trimmed, and failing
        ' either check transfers to the message page, which ends this page's execution.
        If ValviNixForumConfig.ValviNixUser.Master = False Or ValviNixForumConfig.IIxneTroData.ValviNixChkMaster(Request.RawUrl.ToString.Replace("'", "").Trim) = False Then
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrType=1")
        Else
            ' A first request only displays values; any postback is treated as a save, and nothing
            ' on this page is shown after it, because the save always ends in a transfer.
            If IsPostBack = False Then

                TableSetting.Visible = True

                ShowInfo(ValviNixForumConfig)
            Else

                TableSetting.Visible = False

                SaveDefaultInfo(ValviNixForumConfig)
            End If
        End If

        ' Only drops the local reference; it is not reached when a Server.Transfer above has ended
        ' the request.
        ValviNixForumConfig = Nothing
    End Sub

#Region "显示信息"

    ''' <summary>
    ''' Fills every control from the stored values. A two-item list gets item 1 when the stored
    ''' value is 1 and item 0 otherwise, except Default_Setting0 and Default_Setting2, where 0 picks
    ''' item 0 and anything else item 1. Each CInt throws if a stored value is empty or not numeric,
    ''' which stops the page.
    ''' </summary>
    Private Sub ShowInfo(ByVal ValviNixForumConfig As ValviNixCheck.ForumConfig)

        '是否启用超级大军为版主操作
        If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(0)) = 0 Then
            ' For example, a stored value of 0 selects item 0, while 1 or 7 both select item 1.
            Default_Setting0.Items(0).Selected = True
        Else
            Default_Setting0.Items(1).Selected = True
        End If

        ' Three-way mapping: 1 gives item 0, 2 gives item 1, and any other number, such as 0 or 5,
        ' gives item 2.
        If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(1)) = 1 Then
            Default_Setting1.Items(0).Selected = True
        ElseIf CInt(ValviNixForumConfig.CIxneTro.Default_Setting(1)) = 2 Then
            Default_Setting1.Items(1).Selected = True
        Else
            Default_Setting1.Items(2).Selected = True
        End If

        ' Same 0/other mapping as Default_Setting0.
        If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(2)) = 0 Then
            Default_Setting2.Items(0).Selected = True
        Else
            Default_Setting2.Items(1).Selected = True
        End If

        ' Text settings are copied unchanged; SaveDefaultInfo later strips any commas typed into
        ' them.
        Default_Setting3.Text = ValviNixForumConfig.CIxneTro.Default_Setting(3)

        ' The order is shifted against the stored numbers: 0 selects item 2, 1 selects item 0, and
        ' any other value, for example 2 or 9, selects item 1. Since a radio list or drop-down
        ' posts its selected item's Value, a saved choice shows again as the same item only if
        ' each item's Value is a number that maps back to that item here.
        If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(4)) = 0 Then
            Default_Setting4.Items(2).Selected = True
        ElseIf CInt(ValviNixForumConfig.CIxneTro.Default_Setting(4)) = 1 Then
            Default_Setting4.Items(0).Selected = True
        Else
            Default_Setting4.Items(1).Selected = True
        End If

        ' From here on, every two-item list uses the 1/other mapping: 1 picks item 1, and 0, 2 or
        ' any other number picks item 0.
        If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(5)) = 1 Then
            Default_Setting5.Items(1).Selected = True
        Else
            Default_Setting5.Items(0).Selected = True
        End If

        Default_Setting6.Text = ValviNixForumConfig.CIxneTro.Default_Setting(6)

        Default_Setting7.Text = ValviNixForumConfig.CIxneTro.Default_Setting(7)

        Default_Setting8.Text = ValviNixForumConfig.CIxneTro.Default_Setting(8)

        If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(9)) = 1 Then
            Default_Setting9.Items(1).Selected = True
        Else
            Default_Setting9.Items(0).Selected = True
        End If

        If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(10)) = 1 Then
            Default_Setting10.Items(1).Selected = True
        Else
            Default_Setting10.Items(0).Selected = True
        End If

        If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(11)) = 1 Then
            Default_Setting11.Items(1).Selected = True
        Else
            Default_Setting11.Items(0).Selected = True
        End If

        If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(12)) = 1 Then
            Default_Setting12.Items(1).Selected = True
        Else
            Default_Setting12.Items(0).Selected = True
        End If

        If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(13)) = 1 Then
            Default_Setting13.Items(1).Selected = True
        Else
            Default_Setting13.Items(0).Selected = True
        End If

        Default_Setting14.Text = ValviNixForumConfig.CIxneTro.Default_Setting(14)

        Default_Setting15.Text = ValviNixForumConfig.CIxneTro.Default_Setting(15)

        If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(16)) = 1 Then
            Default_Setting16.Items(1).Selected = True
        Else
            Default_Setting16.Items(0).Selected = True
        End If

        ' Default_Setting18 is a drop-down but uses the same two-item 1/other mapping as the radio
        ' lists.
        Default_Setting17.Text = ValviNixForumConfig.CIxneTro.Default_Setting(17)

        If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(18)) = 1 Then
            Default_Setting18.Items(1).Selected = True
        Else
            Default_Setting18.Items(0).Selected = True
        End If

        If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(19)) = 1 Then
            Default_Setting19.Items(1).Selected = True
        Else
            Default_Setting19.Items(0).Selected = True
        End If

        Default_Setting20.Text = ValviNixForumConfig.CIxneTro.Default_Setting(20)

        If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(21)) = 1 Then
            Default_Setting21.Items(1).Selected = True
        Else
            Default_Setting21.Items(0).Selected = True
        End If

        Default_Setting22.Text = ValviNixForumConfig.CIxneTro.Default_Setting(22)

        Default_Setting23.Text = ValviNixForumConfig.CIxneTro.Default_Setting(23)

        Default_Setting24.Text = ValviNixForumConfig.CIxneTro.Default_Setting(24)

        Default_Setting25.Text = ValviNixForumConfig.CIxneTro.Default_Setting(25)

        If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(26)) = 1 Then
            Default_Setting26.Items(1).Selected = True
        Else
            Default_Setting26.Items(0).Selected = True
        End If

        If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(27)) = 1 Then
            Default_Setting27.Items(1).Selected = True
        Else
            Default_Setting27.Items(0).Selected = True
        End If

        If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(28)) = 1 Then
            Default_Setting28.Items(1).Selected = True
        Else
            Default_Setting28.Items(0).Selected = True
        End If

        If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(29)) = 1 Then
            Default_Setting29.Items(1).Selected = True
        Else
            Default_Setting29.Items(0).Selected = True
        End If

        Default_Setting30.Text = ValviNixForumConfig.CIxneTro.Default_Setting(30)

        Default_Setting31.Text = ValviNixForumConfig.CIxneTro.Default_Setting(31)

        Default_Setting32.Text = ValviNixForumConfig.CIxneTro.Default_Setting(32)

        Default_Setting33.Text = ValviNixForumConfig.CIxneTro.Default_Setting(33)

        Default_Setting34.Text = ValviNixForumConfig.CIxneTro.Default_Setting(34)

        If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(35)) = 1 Then
            Default_Setting35.Items(1).Selected = True
        Else
            Default_Setting35.Items(0).Selected = True
        End If

        Default_Setting36.Text = ValviNixForumConfig.CIxneTro.Default_Setting(36)

        Default_Setting37.Text = ValviNixForumConfig.CIxneTro.Default_Setting(37)

        Default_Setting38.Text = ValviNixForumConfig.CIxneTro.Default_Setting(38)

        If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(39)) = 1 Then
            Default_Setting39.Items(1).Selected = True
        Else
            Default_Setting39.Items(0).Selected = True
        End If

        If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(40)) = 1 Then
            Default_Setting40.Items(1).Selected = True
        Else
            Default_Setting40.Items(0).Selected = True
        End If

        If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(41)) = 1 Then
            Default_Setting41.Items(1).Selected = True
        Else
            Default_Setting41.Items(0).Selected = True
        End If

        If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(42)) = 1 Then
            Default_Setting42.Items(1).Selected = True
        Else
            Default_Setting42.Items(0).Selected = True
        End If

        If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(43)) = 1 Then
            Default_Setting43.Items(1).Selected = True
        Else
            Default_Setting43.Items(0).Selected = True
        End If

        If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(44)) = 1 Then
            Default_Setting44.Items(1).Selected = True
        Else
            Default_Setting44.Items(0).Selected = True
        End If

        If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(45)) = 1 Then
            Default_Setting45.Items(1).Selected = True
        Else
            Default_Setting45.Items(0).Selected = True
        End If

        Default_Setting46.Text = ValviNixForumConfig.CIxneTro.Default_Setting(46)

        Default_Setting47.Text = ValviNixForumConfig.CIxneTro.Default_Setting(47)

        Default_Setting48.Text = ValviNixForumConfig.CIxneTro.Default_Setting(48)

        Default_Setting49.Text = ValviNixForumConfig.CIxneTro.Default_Setting(49)

        ' Notice texts fill Default_Info0 to Default_Info9 by the same index.
        Default_Info0.Text = ValviNixForumConfig.CIxneTro.Default_Info(0)

        Default_Info1.Text = ValviNixForumConfig.CIxneTro.Default_Info(1)

        Default_Info2.Text = ValviNixForumConfig.CIxneTro.Default_Info(2)

        Default_Info3.Text = ValviNixForumConfig.CIxneTro.Default_Info(3)

        Default_Info4.Text = ValviNixForumConfig.CIxneTro.Default_Info(4)

        Default_Info5.Text = ValviNixForumConfig.CIxneTro.Default_Info(5)

        Default_Info6.Text = ValviNixForumConfig.CIxneTro.Default_Info(6)

        Default_Info7.Text = ValviNixForumConfig.CIxneTro.Default_Info(7)

        Default_Info8.Text = ValviNixForumConfig.CIxneTro.Default_Info(8)

        Default_Info9.Text = ValviNixForumConfig.CIxneTro.Default_Info(9)

        Default_Copyright.Text = ValviNixForumConfig.CIxneTro.Default_Copyright

        Default_ForumStop.Text = ValviNixForumConfig.CIxneTro.Default_ForumStop

        ' Base statistics come from the data layer; the numbers and the date are turned into text
        ' by Visual Basic's implicit conversion, so the date appears in the server culture's
        ' format that CDate reads back on save.
        Dim BaseInfo As IxneTro.Components.Admin.ValviNixBaseInfo

        BaseInfo = ValviNixForumConfig.IIxneTroData.ValviNixBaseInfo

        UserCount.Text = BaseInfo.UserCount

        TopicCount.Text = BaseInfo.TopicCount

        PostCount.Text = BaseInfo.PostCount

        MaxPostCount.Text = BaseInfo.MaxPostCount

        MaxOnline.Text = BaseInfo.MaxOnline

        MaxOnlineDate.Text = BaseInfo.MaxOnlineDate

        BaseInfo = Nothing
    End Sub

#End Region

#Region "保存默认信息"

    Private Sub SaveDefaultInfo(ByVal ValviNixForumConfig As ValviNixCheck.ForumConfig)
        Dim SaveDefault_Info As String

        ' The ten notice texts are joined the same way, in order 0 to 9, with the commas taken out
        ' of each, so the result always has nine separators, even when some fields are absent.
        SaveDefault_Info = Replace(Request.Form("Default_Info0"), ",", "") & "," & Replace(Request.Form("Default_Info1"), ",", "") & "," & Replace(Request.Form("Default_Info2"), ",", "") & "," & Replace(Request.Form("Default_Info3"), ",", "") & "," & Replace(Request.Form("Default_Info4"), ",", "") & "," & Replace(Request.Form("Default_Info5"), ",", "") & "," & Replace(Request.Form("Default_Info6"), ",", "") & "," & Replace(Request.Form("Default_Info7"), ",", "") & "," & Replace(Request.Form("Default_Info8"), ",", "") & "," & Replace(Request.Form("Default_Info9"), ",", "")

        Dim SaveDefault_Setting As String

        ' Settings are joined in index order 0 to 49, matching the control numbers and the
        ' Default_Setting(n) indices that ShowInfo reads back. A missing form field adds an empty
        ' string in its slot and a value's own commas are taken out, so the later values keep
        ' their positions.
        SaveDefault_Setting = Replace(Request.Form("Default_Setting0"), ",", "") & "," & Replace(Request.Form("Default_Setting1"), ",", "") & "," & Replace(Request.Form("Default_Setting2"), ",", "") & "," & Replace(Request.Form("Default_Setting3"), ",", "") & "," & Replace(Request.Form("Default_Setting4"), ",", "") & "," & Replace(Request.Form("Default_Setting5"), ",", "") & "," & Replace(Request.Form("Default_Setting6"), ",", "") & "," & Replace(Request.Form("Default_Setting7"), ",", "") & "," & Replace(Request.Form("Default_Setting8"), ",", "") & "," & Replace(Request.Form("Default_Setting9"), ",", "") & "," & Replace(Request.Form("Default_Setting10"), ",", "") & "," & Replace(Request.Form("Default_Setting11"), ",", "") & "," & Replace(Request.Form("Default_Setting12"), ",", "") & "," & Replace(Request.Form("Default_Setting13"), ",", "") & "," & Replace(Request.Form("Default_Setting14"), ",", "") & "," & Replace(Request.Form("Default_Setting15"), ",", "") & "," & Replace(Request.Form("Default_Setting16"), ",", "") & "," & Replace(Request.Form("Default_Setting17"), ",", "") & "," & Replace(Request.Form("Default_Setting18"), ",", "") & "," & Replace(Request.Form("Default_Setting19"), ",", "") & "," & Replace(Request.Form("Default_Setting20"), ",", "") & "," & Replace(Request.Form("Default_Setting21"), ",", "") & "," & Replace(Request.Form("Default_Setting22"), ",", "") & "," & Replace(Request.Form("Default_Setting23"), ",", "") & "," & Replace(Request.Form("Default_Setting24"), ",", "") & "," & Replace(Request.Form("Default_Setting25"), ",", "") & "," & Replace(Request.Form("Default_Setting26"), ",", "") & "," & Replace(Request.Form("Default_Setting27"), ",", "") & "," & Replace(Request.Form("Default_Setting28"), ",", "") & "," & Replace(Request.Form("Default_Setting29"), ",", "") & "," & Replace(Request.Form("Default_Setting30"), ",", "") & "," & Replace(Request.Form("Default_Setting31"), ",", "") & "," & Replace(Request.Form("Default_Setting32"), ",", "") & "," & Replace(Request.Form("Default_Setting33"), ",", "") & "," & Replace(Request.Form("Default_Setting34"), ",", "") & "," & Replace(Request.Form("Default_Setting35"), ",", "") & "," & Replace(Request.Form("Default_Setting36"), ",", "") & "," & Replace(Request.Form("Default_Setting37"), ",", "") & "," & Replace(Request.Form("Default_Setting38"), ",", "") & "," & Replace(Request.Form("Default_Setting39"), ",", "") & "," & Replace(Request.Form("Default_Setting40"), ",", "") & "," & Replace(Request.Form("Default_Setting41"), ",", "") & "," & Replace(Request.Form("Default_Setting42"), ",", "") & "," & Replace(Request.Form("Default_Setting43"), ",", "") & "," & Replace(Request.Form("Default_Setting44"), ",", "") & "," & Replace(Request.Form("Default_Setting45"), ",", "") & "," & Replace(Request.Form("Default_Setting46"), ",", "") & "," & Replace(Request.Form("Default_Setting47"), ",", "") & "," & Replace(Request.Form("Default_Setting48"), ",", "") & "," & Replace(Request.Form("Default_Setting49"), ",", "")

        ' No comma removal here, unlike the joined strings, since these values are not split by
        ' position.
        Dim SaveDefault_Copyright As String

        SaveDefault_Copyright = Request.Form("Default_Copyright")

        Dim SaveDefault_ForumStop As String

        SaveDefault_ForumStop = Request.Form("Default_ForumStop")

        ' Carries the four strings to ValviNixSaveDefaultInfo together with the statistics.
        Dim ValviNixInfo As New IxneTro.Components.ValviNixDefaultInfo

        ValviNixInfo.Default_Info = SaveDefault_Info

        ValviNixInfo.Default_Setting = SaveDefault_Setting

        ValviNixInfo.Default_Copyright = SaveDefault_Copyright

        ValviNixInfo.Default_ForumStop = SaveDefault_ForumStop

        ' Each conversion runs before anything is saved, so an empty or non-numeric box throws and
        ' nothing is written. CInt rounds halves to even: "12.5" becomes 12 and "13.5" becomes 14.
        Dim BaseInfo As New IxneTro.Components.Admin.ValviNixBaseInfo

        BaseInfo.UserCount = CInt(Request.Form("UserCount"))

        BaseInfo.TopicCount = CInt(Request.Form("TopicCount"))

        BaseInfo.PostCount = CInt(Request.Form("PostCount"))

        BaseInfo.MaxPostCount = CInt(Request.Form("MaxPostCount"))

        BaseInfo.MaxOnline = CInt(Request.Form("MaxOnline"))

        ' CDate reads the text in the current culture; a value that cannot be read as a date
        ' throws here, before the save call.
        BaseInfo.MaxOnlineDate = CDate(Request.Form("MaxOnlineDate"))

        ' The save reports success as a Boolean. Only on success is a log entry written, holding
        ' the action text, the administrator's user name and the executing page path, before the
        ' transfer to the success message.
        If ValviNixForumConfig.IIxneTroData.ValviNixSaveDefaultInfo(ValviNixInfo, BaseInfo) = True Then
            ValviNixForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "更新论坛基本信息", 1, ValviNixForumConfig.ValviNixUser.UserName, Request.CurrentExecutionFilePath)

            ' Server.Transfer runs the message page in this same request and ends this one; the
            ' browser's address stays on this page, and the message text travels in the query
            ' string.
            Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=论坛基本信息设置成功！")
        Else
            ' On failure no log entry is written; the transfer carries an error text instead of
            ' the success text.
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=论坛基本信息更新失败。")
        End If

    End Sub

#End Region

End Class
