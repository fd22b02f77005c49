' Lets a forum master view and save one forum's advanced settings, and approve or delete forum
' masters. Page_Load builds a single ForumConfig, checks master rights, then dispatches on the
' ActionType query value. That value either shows one of two master user controls, runs PassMaster
' or DelForumMaster, or by default fills the settings form on the first request and saves it on
' postback. Reading and saving share one layout: ValviNix_ForumSettings maps indexed ValviNixForum
' values onto the Forum_Setting controls by the number in their names. ValviNix_SaveForumSettings
' joins the posted values back in the same order. Every path that does not just display a panel
' ends in Server.Transfer to ValviNix_Message.aspx with a MessageType and message text.
Option Strict On
Option Explicit On 

Imports System.Web.UI.WebControls

''' <summary>
''' Code-behind page whose protected WithEvents fields are bound by ASP.NET to the markup controls
''' with matching IDs, so renaming a field requires the same change in the markup.
''' </summary>
Public Class ValviNix_ForumSetting
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Container for the whole settings form; Page_Load hides it and shows it again only on the
    ''' first request of the default branch.
    ''' </summary>
    Protected WithEvents TableForumSetting As Global.System.Web.UI.HtmlControls.HtmlTable
    ''' <summary>
    ''' Shows the forum's ForumName above the settings form.
    ''' </summary>
    Protected WithEvents LitForumName As Global.System.Web.UI.WebControls.Literal
    ''' <summary>
    ''' The number in each Forum_Setting name is the index of its value in ValviNixForum and its
    ''' position in the saved setting string.
    ''' </summary>
    Protected WithEvents Forum_Setting0 As Global.System.Web.UI.WebControls.RadioButtonList
    ''' <summary>
    ''' Fields are declared out of numeric order; only the number in the name ties a control to its
    ''' value index.
    ''' </summary>
    Protected WithEvents Forum_Setting6 As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Forum_Setting7 As Global.System.Web.UI.WebControls.RadioButtonList
    ''' <summary>
    ''' TextBox fields take their value as text, while RadioButtonList and DropDownList fields have
    ''' an item picked from the stored number in ValviNix_ForumSettings.
    ''' </summary>
    Protected WithEvents Forum_Setting8 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Forum_Setting1 As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Forum_Setting2 As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Forum_Setting4 As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Forum_Setting3 As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Forum_Setting5 As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Forum_Setting9 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Forum_Setting10 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Forum_Setting11 As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Stored values 0, 5, 15, 30, 60, 120 and 180 select items 0 to 6 of this list, in that order.
    ''' </summary>
    Protected WithEvents Forum_Setting12 As Global.System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' Stored values 0 to 5 select the item with the same index.
    ''' </summary>
    Protected WithEvents Forum_Setting13 As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Forum_Setting14 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Forum_Setting15 As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Forum_Setting16 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Forum_Setting26 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Forum_Setting17 As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Forum_Setting18 As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Forum_Setting19 As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Forum_Setting20 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Forum_Setting21 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Forum_Setting22 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Forum_Setting23 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Forum_Setting24 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Forum_Setting25 As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Unlike the other radio lists, stored 1 selects item 0, stored 2 selects item 1, and anything
    ''' else selects item 2.
    ''' </summary>
    Protected WithEvents Forum_Setting27 As Global.System.Web.UI.WebControls.RadioButtonList
    ''' <summary>
    ''' Topic rows are inserted into this table after its first three rows, which must already exist
    ''' in the markup.
    ''' </summary>
    Protected WithEvents TableForumTopic As Global.System.Web.UI.WebControls.Table
    Protected WithEvents Forum_Setting31 As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Forum_Setting32 As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Forum_Setting33 As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Forum_Setting34 As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Forum_Setting35 As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Forum_Setting36 As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Forum_Setting37 As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Forum_Setting38 As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Forum_Setting39 As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Forum_Setting40 As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Forum_Setting41 As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Shown only for ActionType=ForumMaster, after it is given the page's ForumConfig.
    ''' </summary>
    Protected WithEvents MyValviNixForumMaster As Global.IxneTro.Controls.ValviNixForumMaster
    ''' <summary>
    ''' Shared by ActionType=ModifyMaster and AddMaster; the two branches differ only in the IsAdd
    ''' value they set.
    ''' </summary>
    Protected WithEvents MyValviNixAddForumMaster As Global.IxneTro.Controls.ValviNixAddForumMaster

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Runs before Page_Load; the InitializeComponent it calls has an empty body.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Web 窗体设计器要求该调用。
        InitializeComponent()
    End Sub

#End Region

    ' 警告: 以下占位符声明是 Web 窗体设计器所必需的。
    ' 不要删除或移动它。
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        Response.Expires = -1
        ' Together with Expires = -1 and no-cache, this keeps browsers and proxies from reusing a
        ' cached copy, so the form always reflects the current stored settings.
        Response.ExpiresAbsolute = Now()
        Response.CacheControl = "no-cache"

        ' All three panels start hidden, and each branch below turns on only the one it needs.
        TableForumSetting.Visible = False
        MyValviNixForumMaster.Visible = False
        MyValviNixAddForumMaster.Visible = False

        ' This one instance supplies the current user, the forum's indexed values, the data access
        ' object and the integer check used by every branch and helper below.
        Dim myValviNixForumConfig As New ValviNixCheck.ForumConfig("未知")
        ' This uses Or, not OrElse, so ValviNixChkMaster runs even when the user is not a master.
        ' Single quotes are stripped from the path before it is passed.
        If myValviNixForumConfig.ValviNixUser.Master = False Or myValviNixForumConfig.IIxneTroData.ValviNixChkMaster(Request.CurrentExecutionFilePath.ToString.Replace("'", "").Trim) = False Then
            ' ErrType=1 is passed on to the message page; the Return keeps the rest of Page_Load
            ' from running.
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrType=1")
            Return
        End If

        ' A missing ActionType compares as an empty string, matches no case, and falls through to
        ' Case Else.
        Select Case Request.QueryString("ActionType")
            Case "ForumMaster"
                MyValviNixForumMaster.Visible = True
                ' The user control receives the same config object as this page, so it sees the
                ' same user and forum.
                MyValviNixForumMaster.ForumConfig = myValviNixForumConfig
            Case "ModifyMaster"
                ' IsAdd = False here and True in AddMaster is the only difference between the two
                ' branches.
                MyValviNixAddForumMaster.IsAdd = False
                MyValviNixAddForumMaster.ForumConfig = myValviNixForumConfig
                MyValviNixAddForumMaster.Visible = True
            Case "AddMaster"
                MyValviNixAddForumMaster.ForumConfig = myValviNixForumConfig
                MyValviNixAddForumMaster.IsAdd = True
                MyValviNixAddForumMaster.Visible = True
            Case "PassMaster"
                ' PassMaster and DelForumMaster validate their own query values and finish with a
                ' transfer on every path.
                PassMaster(myValviNixForumConfig)
            Case "DelForumMaster"
                DelForumMaster(myValviNixForumConfig)
            Case Else

                ' First request fills the form; a postback saves the posted form instead.
                If Page.IsPostBack = False Then
                    ' A missing query value is Nothing, which VB compares equal to "", so both
                    ' missing and empty ForumID land here.
                    If Request.QueryString("ForumID") = "" Then
                        Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=请指定正确的参数。")
                        Exit Sub
                    ElseIf myValviNixForumConfig.ValviNixIsInteger(Request.QueryString("ForumID")) = False Then
                        Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=请指定正确的参数。")
                        Exit Sub
                    End If

                    TableForumSetting.Visible = True
                    ' The form is filled only on the first request; on postback the controls carry
                    ' the posted values and the save path runs instead.
                    ValviNix_ForumSettings(myValviNixForumConfig)
                Else
                    ' The postback path skipped the ForumID check above, so
                    ' ValviNix_SaveForumSettings repeats it before saving.
                    ValviNix_SaveForumSettings(myValviNixForumConfig)
                End If
        End Select

        ' Drops the page's reference to the config once the branch has run.
        myValviNixForumConfig = Nothing
    End Sub

    ''' <summary>
    ''' Copies each indexed ValviNixForum value into the control whose name carries the same index.
    ''' Values feeding radio and drop-down controls must convert with CInt. Two-item radio lists
    ''' follow one rule: stored 1 selects item 1 and any other number selects item 0. Topics are
    ''' built as extra table rows from three parallel lists.
    ''' </summary>
    Private Sub ValviNix_ForumSettings(ByVal ValviNixForumConfig As ValviNixCheck.ForumConfig)
        Dim TmpArray() As String
        Dim TmpArray2() As String
        Dim TmpArray3() As String
        Dim TmpCell As TableCell
        Dim TmpCell2 As TableCell
        Dim TmpRow As TableRow
        Dim TmpI As Integer

        LitForumName.Text = ValviNixForumConfig.ValviNixForum.ForumName
        ' For example, stored "1" selects item 1, while "0" or "3" both select item 0.
        If CInt(ValviNixForumConfig.ValviNixForum(0)) = 1 Then
            Forum_Setting0.Items(1).Selected = True
        Else
            Forum_Setting0.Items(0).Selected = True
        End If
        If CInt(ValviNixForumConfig.ValviNixForum(1)) = 1 Then
            Forum_Setting1.Items(1).Selected = True
        Else
            Forum_Setting1.Items(0).Selected = True
        End If
        If CInt(ValviNixForumConfig.ValviNixForum(2)) = 1 Then
            Forum_Setting2.Items(1).Selected = True
        Else
            Forum_Setting2.Items(0).Selected = True
        End If
        ' Three-way choice: 2 selects item 2, 1 selects item 1, and any other number selects item
        ' 0.
        If CInt(ValviNixForumConfig.ValviNixForum(3)) = 2 Then
            Forum_Setting3.Items(2).Selected = True
        ElseIf CInt(ValviNixForumConfig.ValviNixForum(3)) = 1 Then
            Forum_Setting3.Items(1).Selected = True
        Else
            Forum_Setting3.Items(0).Selected = True
        End If
        If CInt(ValviNixForumConfig.ValviNixForum(4)) = 1 Then
            Forum_Setting4.Items(1).Selected = True
        Else
            Forum_Setting4.Items(0).Selected = True
        End If
        If CInt(ValviNixForumConfig.ValviNixForum(5)) = 1 Then
            Forum_Setting5.Items(1).Selected = True
        Else
            Forum_Setting5.Items(0).Selected = True
        End If
        If CInt(ValviNixForumConfig.ValviNixForum(6)) = 1 Then
            Forum_Setting6.Items(1).Selected = True
        Else
            Forum_Setting6.Items(0).Selected = True
        End If
        If CInt(ValviNixForumConfig.ValviNixForum(7)) = 1 Then
            Forum_Setting7.Items(1).Selected = True
        Else
            Forum_Setting7.Items(0).Selected = True
        End If
        ' Text values are copied as stored, with no conversion.
        Forum_Setting8.Text = ValviNixForumConfig.ValviNixForum(8)
        Forum_Setting9.Text = ValviNixForumConfig.ValviNixForum(9)
        Forum_Setting10.Text = ValviNixForumConfig.ValviNixForum(10)
        Forum_Setting11.Text = ValviNixForumConfig.ValviNixForum(11)
        ' For example, stored 30 selects item 3. A value not listed here selects nothing, leaving
        ' whatever the list itself selects by default.
        Select Case CInt(ValviNixForumConfig.ValviNixForum(12))
            Case 0
                Forum_Setting12.Items(0).Selected = True
            Case 5
                Forum_Setting12.Items(1).Selected = True
            Case 15
                Forum_Setting12.Items(2).Selected = True
            Case 30
                Forum_Setting12.Items(3).Selected = True
            Case 60
                Forum_Setting12.Items(4).Selected = True
            Case 120
                Forum_Setting12.Items(5).Selected = True
            Case 180
                Forum_Setting12.Items(6).Selected = True
        End Select
        ' A value outside 0 to 5 selects no item here.
        Select Case CInt(ValviNixForumConfig.ValviNixForum(13))
            Case 0
                Forum_Setting13.Items(0).Selected = True
            Case 1
                Forum_Setting13.Items(1).Selected = True
            Case 2
                Forum_Setting13.Items(2).Selected = True
            Case 3
                Forum_Setting13.Items(3).Selected = True
            Case 4
                Forum_Setting13.Items(4).Selected = True
            Case 5
                Forum_Setting13.Items(5).Selected = True
        End Select
        Forum_Setting14.Text = ValviNixForumConfig.ValviNixForum(14)
        If CInt(ValviNixForumConfig.ValviNixForum(15)) = 1 Then
            Forum_Setting15.Items(1).Selected = True
        Else
            Forum_Setting15.Items(0).Selected = True
        End If
        Forum_Setting16.Text = ValviNixForumConfig.ValviNixForum(16)
        If CInt(ValviNixForumConfig.ValviNixForum(17)) = 1 Then
            Forum_Setting17.Items(1).Selected = True
        Else
            Forum_Setting17.Items(0).Selected = True
        End If
        If CInt(ValviNixForumConfig.ValviNixForum(18)) = 1 Then
            Forum_Setting18.Items(1).Selected = True
        Else
            Forum_Setting18.Items(0).Selected = True
        End If
        If CInt(ValviNixForumConfig.ValviNixForum(19)) = 1 Then
            Forum_Setting19.Items(1).Selected = True
        Else
            Forum_Setting19.Items(0).Selected = True
        End If
        Forum_Setting20.Text = ValviNixForumConfig.ValviNixForum(20)
        Forum_Setting21.Text = ValviNixForumConfig.ValviNixForum(21)
        Forum_Setting22.Text = ValviNixForumConfig.ValviNixForum(22)
        Forum_Setting23.Text = ValviNixForumConfig.ValviNixForum(23)
        Forum_Setting24.Text = ValviNixForumConfig.ValviNixForum(24)
        Forum_Setting25.Text = ValviNixForumConfig.ValviNixForum(25)
        Forum_Setting26.Text = ValviNixForumConfig.ValviNixForum(26)
        ' Stored 0, or any value other than 1 and 2, selects the third item.
        If CInt(ValviNixForumConfig.ValviNixForum(27)) = 1 Then
            Forum_Setting27.Items(0).Selected = True
        ElseIf CInt(ValviNixForumConfig.ValviNixForum(27)) = 2 Then
            Forum_Setting27.Items(1).Selected = True
        Else
            Forum_Setting27.Items(2).Selected = True
        End If

        '设置专题
        TmpArray = Split(ValviNixForumConfig.ValviNixForum(28), ",")
        ' Values 28, 29 and 30 are parallel comma lists of topic name, picture and marker, so
        ' element TmpI of each belongs to the same topic and the later lists need at least as many
        ' elements as the first.
        TmpArray2 = Split(ValviNixForumConfig.ValviNixForum(29), ",")
        TmpArray3 = Split(ValviNixForumConfig.ValviNixForum(30), ",")
        ' Stored lists end with a comma, so Split yields one empty last element, which the Length
        ' - 2 bound skips. For example, "News,Help," splits into three elements and builds two
        ' rows. An empty list splits into one element, and no row is built.
        For TmpI = 0 To TmpArray.Length - 2
            TmpRow = New TableRow
            TmpCell = New TableCell
            ' Each row holds three label and input pairs: name, picture and marker.
            TmpCell.Text = "专题名称"
            TmpCell.Width = Unit.Percentage(5)
            TmpRow.Cells.Add(TmpCell)

            TmpCell = New TableCell
            TmpCell.Width = Unit.Percentage(20)
            ' Every row's input shares the name ForumTopic, so the browser posts all of them and
            ' Request.Form returns them joined with commas for the save path. HtmlEncode keeps a
            ' quote in the value from ending the attribute early.
            TmpCell.Text = "<input Type=""text"" name=""ForumTopic"" value=""" & Server.HtmlEncode(TmpArray(TmpI)) & """>"
            TmpRow.Cells.Add(TmpCell)

            TmpCell = New TableCell
            TmpCell.Text = "专题图片"
            TmpCell.Width = Unit.Percentage(5)
            TmpRow.Cells.Add(TmpCell)

            TmpCell = New TableCell
            ' Posted as TopicPic, read back in ValviNix_SaveForumSettings alongside ForumTopic.
            TmpCell.Text = "<input Type=""text"" name=""TopicPic"" value=""" & Server.HtmlEncode(TmpArray2(TmpI)) & """>"
            TmpRow.Cells.Add(TmpCell)

            TmpCell = New TableCell
            TmpCell.Text = "专题标识"
            TmpCell.Width = Unit.Percentage(5)
            TmpRow.Cells.Add(TmpCell)

            TmpCell = New TableCell
            ' Posted as TopicModeID, the third of the parallel lists read back on save.
            TmpCell.Text = "<input Type=""text"" name=""TopicModeID"" value=""" & Server.HtmlEncode(TmpArray3(TmpI)) & """>"
            TmpRow.Cells.Add(TmpCell)

            ' Each row goes in below the table's first three rows and after the rows already
            ' added, so the topics show in stored order. The table must already hold at least three
            ' rows.
            TableForumTopic.Rows.AddAt(3 + TmpI, TmpRow)
        Next

        ' Indexes 31 to 40 all use the two-item rule: stored 1 selects item 1, anything else item
        ' 0.
        If CInt(ValviNixForumConfig.ValviNixForum(31)) = 1 Then
            Forum_Setting31.Items(1).Selected = True
        Else
            Forum_Setting31.Items(0).Selected = True
        End If
        If CInt(ValviNixForumConfig.ValviNixForum(32)) = 1 Then
            Forum_Setting32.Items(1).Selected = True
        Else
            Forum_Setting32.Items(0).Selected = True
        End If
        If CInt(ValviNixForumConfig.ValviNixForum(33)) = 1 Then
            Forum_Setting33.Items(1).Selected = True
        Else
            Forum_Setting33.Items(0).Selected = True
        End If
        If CInt(ValviNixForumConfig.ValviNixForum(34)) = 1 Then
            Forum_Setting34.Items(1).Selected = True
        Else
            Forum_Setting34.Items(0).Selected = True
        End If

        If CInt(ValviNixForumConfig.ValviNixForum(35)) = 1 Then
            Forum_Setting35.Items(1).Selected = True
        Else
            Forum_Setting35.Items(0).Selected = True
        End If

        If CInt(ValviNixForumConfig.ValviNixForum(36)) = 1 Then
            Forum_Setting36.Items(1).Selected = True
        Else
            Forum_Setting36.Items(0).Selected = True
        End If

        If CInt(ValviNixForumConfig.ValviNixForum(37)) = 1 Then
            Forum_Setting37.Items(1).Selected = True
        Else
            Forum_Setting37.Items(0).Selected = True
        End If

        If CInt(ValviNixForumConfig.ValviNixForum(38)) = 1 Then
            Forum_Setting38.Items(1).Selected = True
        Else
            Forum_Setting38.Items(0).Selected = True
        End If

        If CInt(ValviNixForumConfig.ValviNixForum(39)) = 1 Then
            Forum_Setting39.Items(1).Selected = True
        Else
            Forum_Setting39.Items(0).Selected = True
        End If

        If CInt(ValviNixForumConfig.ValviNixForum(40)) = 1 Then
            Forum_Setting40.Items(1).Selected = True
        Else
            Forum_Setting40.Items(0).Selected = True
        End If
        ' Last value filled by this page; the save string still carries fields 42 to 44 after it.
        Forum_Setting41.Text = ValviNixForumConfig.ValviNixForum(41)
    End Sub

    ''' <summary>
    ''' Rechecks ForumID, rebuilds the three topic lists from the posted rows, and joins all fields
    ''' into one string. It then saves that string for the forum. On success it calls GetAllForum,
    ''' writes a log entry and transfers to a success message; otherwise it transfers to an error.
    ''' </summary>
    Private Sub ValviNix_SaveForumSettings(ByVal ValviNixForumConfig As ValviNixCheck.ForumConfig)
        Dim IsError As Boolean = False
        Dim ErrStr As String
        If Request.QueryString("ForumID") = "" Then
            IsError = True
            ErrStr = "请指定正确的参数。"
        ElseIf ValviNixForumConfig.ValviNixIsInteger(Request.QueryString("ForumID")) = False Then
            IsError = True
            ErrStr = "请指定正确的参数。"
        End If

        ' ErrStr is only used here, where IsError guarantees one of the branches above has set it.
        If IsError = True Then
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=" & ErrStr)
            Exit Sub
        End If

        ' These start as Nothing, which VB concatenates as "", so with no kept rows each list is
        ' saved as an empty field.
        Dim ForumTopic As String
        Dim ForumTopicPic As String
        Dim ForumTopicID As String
        Dim TmpArray() As String
        Dim TmpArray2() As String
        Dim TmpArray3() As String
        Dim TmpI As Integer
        ' Several inputs posted under one name arrive as a single comma-joined value, and Split
        ' turns it back into one element per row.
        TmpArray = Split(Request.Form("ForumTopic"), ",")
        TmpArray2 = Split(Request.Form("TopicPic"), ",")
        TmpArray3 = Split(Request.Form("TopicModeID"), ",")
        ' A row with a blank name is dropped together with its picture and marker, which keeps the
        ' three lists aligned. Each kept entry gets a trailing comma, and the reader in
        ' ValviNix_ForumSettings relies on it. With no rows posted, Split yields one empty element
        ' and all three lists stay empty.
        For TmpI = 0 To TmpArray.Length - 1
            ' For example, posted names "A,,B" with pictures "a.gif,x.gif,b.gif" keep rows 0 and
            ' 2, giving "A,B," and "a.gif,b.gif,".
            If TmpArray(TmpI).Trim <> "" Then
                ForumTopic = ForumTopic & TmpArray(TmpI) & ","
                ForumTopicPic = ForumTopicPic & TmpArray2(TmpI) & ","
                ForumTopicID = ForumTopicID & TmpArray3(TmpI) & ","
            End If
        Next

        Dim ForumSetting As String
        ' Each field's position in this "|$"-separated string is its index in ValviNixForum.
        ' Positions 0 to 27 come from the controls, 28 to 30 are the topic lists, and 31 to 44
        ' follow. Inserting or reordering a field shifts every later index. Fields are read by
        ' posted name, so the controls must post under these exact names. This class declares no
        ' controls for 42 to 44, and a field that is not posted adds an empty entry.
        ForumSetting = Request.Form("Forum_Setting0") & "|$" & Request.Form("Forum_Setting1") & "|$" _
        & Request.Form("Forum_Setting2") & "|$" & Request.Form("Forum_Setting3") & "|$" & Request.Form("Forum_Setting4") & "|$" _
        & Request.Form("Forum_Setting5") & "|$" & Request.Form("Forum_Setting6") & "|$" & Request.Form("Forum_Setting7") & "|$" _
        & Request.Form("Forum_Setting8") & "|$" & Request.Form("Forum_Setting9") & "|$" & Request.Form("Forum_Setting10") & "|$" _
        & Request.Form("Forum_Setting11") & "|$" & Request.Form("Forum_Setting12") & "|$" & Request.Form("Forum_Setting13") & "|$" _
        & Request.Form("Forum_Setting14") & "|$" & Request.Form("Forum_Setting15") & "|$" & Request.Form("Forum_Setting16") & "|$" _
        & Request.Form("Forum_Setting17") & "|$" & Request.Form("Forum_Setting18") & "|$" & Request.Form("Forum_Setting19") & "|$" _
        & Request.Form("Forum_Setting20") & "|$" & Request.Form("Forum_Setting21") & "|$" & Request.Form("Forum_Setting22") & "|$" _
        & Request.Form("Forum_Setting23") & "|$" & Request.Form("Forum_Setting24") & "|$" & Request.Form("Forum_Setting25") & "|$" _
        & Request.Form("Forum_Setting26") & "|$" & Request.Form("Forum_Setting27") & "|$" & ForumTopic & "|$" & ForumTopicPic _
        & "|$" & ForumTopicID & "|$" & Request.Form("Forum_Setting31") & "|$" & Request.Form("Forum_Setting32") & "|$" _
        & Request.Form("Forum_Setting33") & "|$" & Request.Form("Forum_Setting34") & "|$" & Request.Form("Forum_Setting35") & "|$" _
        & Request.Form("Forum_Setting36") & "|$" & Request.Form("Forum_Setting37") & "|$" & Request.Form("Forum_Setting38") & "|$" _
        & Request.Form("Forum_Setting39") & "|$" & Request.Form("Forum_Setting40") & "|$" & Request.Form("Forum_Setting41") & "|$" _
        & Request.Form("Forum_Setting42") & "|$" & Request.Form("Forum_Setting43") & "|$" & Request.Form("Forum_Setting44")

        ' CInt runs only after ForumID passed ValviNixIsInteger above. The forum name used in the
        ' messages below comes from the config loaded before this save.
        If ValviNixForumConfig.IIxneTroData.ValviNix_SaveForum_Setting(CInt(Request.QueryString("ForumID")), ForumSetting) = True Then
            ' After a successful save GetAllForum is called with the skin's NomalPath, the same
            ' call PassMaster and DelForumMaster make after removing the "GetAllForum" cache
            ' entry.
            ValviNixForumConfig.IIxneTroData.GetAllForum(ValviNixForumConfig.ValviNixSkin.NomalPath)
            ' The log entry records the acting user's UserName and this page's path.
            ValviNixForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "对论坛版面<b>[" & ValviNixForumConfig.ValviNixForum.ForumName & "]</b>进行高级设置", 1, ValviNixForumConfig.ValviNixUser.UserName, Request.CurrentExecutionFilePath)
            Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=对论坛版面<b>[" & ValviNixForumConfig.ValviNixForum.ForumName & "]</b>进行高级设置成功！")
        Else
            ' The failure text carries two comma-separated parts in one ErrMessages value.
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=发生未知错误。,对论坛版面<b>[" & ValviNixForumConfig.ValviNixForum.ForumName & "]</b>进行高级设置失败。")
        End If
    End Sub

    ''' <summary>
    ''' Both ForumID and ID must be present and pass ValviNixIsInteger; any failure gives one shared
    ''' error. ValviNix_ForumMasterPass returns a code. 0 stops with a not-found message, and 2 also
    ''' removes the "GetAllForum" cache entry and calls GetAllForum. Any nonzero code is logged and
    ''' reported as success.
    ''' </summary>
    Private Sub PassMaster(ByVal ValviNixForumConfig As ValviNixCheck.ForumConfig)
        Dim IsError As Boolean = False
        If Request.QueryString("ForumID") = "" Then
            IsError = True
        ElseIf ValviNixForumConfig.ValviNixIsInteger(Request.QueryString("ForumID")) = False Then
            IsError = True
        End If
        If Request.QueryString("ID") = "" Then
            IsError = True
        ElseIf ValviNixForumConfig.ValviNixIsInteger(Request.QueryString("ID")) = False Then
            IsError = True
        End If

        If IsError = True Then
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=请指定正确的参数。")
            Return
        End If
        Dim PassCode As Byte
        ' ID and ForumID are converted with CInt only after both passed the checks above.
        PassCode = ValviNixForumConfig.IIxneTroData.ValviNix_ForumMasterPass(CInt(Request.QueryString("ID")), CInt(Request.QueryString("ForumID")))
        If PassCode = 0 Then
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=论坛上不存在你要审核的用户。")
            Return
        ElseIf PassCode = 2 Then
            ' Only code 2 clears the cache entry and calls GetAllForum; any other nonzero code
            ' goes straight to the log and success message.
            Dim MyCache As System.Web.Caching.Cache = System.Web.HttpContext.Current.Cache
            MyCache.Remove("GetAllForum")
            ValviNixForumConfig.IIxneTroData.GetAllForum(ValviNixForumConfig.ValviNixSkin.NomalPath)
        End If

        ' The log text uses the ID exactly as given in the query string.
        ValviNixForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "审核版主<b>[" & Request.QueryString("ID") & "]</b>资料", 1, ValviNixForumConfig.ValviNixUser.UserName, Request.CurrentExecutionFilePath)
        System.Web.HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=更新版主<b>[" & Request.QueryString("ID") & "]</b>资料成功！")
    End Sub

    ''' <summary>
    ''' Mirrors PassMaster, calling ValviNix_ForumMasterDel with the same checks and the same
    ''' meaning for codes 0 and 2.
    ''' </summary>
    Private Sub DelForumMaster(ByVal ValviNixForumConfig As ValviNixCheck.ForumConfig)
        Dim IsError As Boolean = False
        If Request.QueryString("ForumID") = "" Then
            IsError = True
        ElseIf ValviNixForumConfig.ValviNixIsInteger(Request.QueryString("ForumID")) = False Then
            IsError = True
        End If
        If Request.QueryString("ID") = "" Then
            IsError = True
        ElseIf ValviNixForumConfig.ValviNixIsInteger(Request.QueryString("ID")) = False Then
            IsError = True
        End If

        If IsError = True Then
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=请指定正确的参数。")
            Return
        End If
        Dim PassCode As Byte
        ' Both values passed ValviNixIsInteger before these CInt conversions.
        PassCode = ValviNixForumConfig.IIxneTroData.ValviNix_ForumMasterDel(CInt(Request.QueryString("ID")), CInt(Request.QueryString("ForumID")))
        If PassCode = 0 Then
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=论坛上不存在你要删除的版主或者用户。")
            Return
        ElseIf PassCode = 2 Then
            Dim MyCache As System.Web.Caching.Cache = System.Web.HttpContext.Current.Cache
            ' Same order as in PassMaster: the cache entry is removed first, then GetAllForum is
            ' called with the skin's NomalPath.
            MyCache.Remove("GetAllForum")
            ValviNixForumConfig.IIxneTroData.GetAllForum(ValviNixForumConfig.ValviNixSkin.NomalPath)
        End If

        ValviNixForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "删除版主<b>[" & Request.QueryString("ID") & "]</b>资料", 1, ValviNixForumConfig.ValviNixUser.UserName, Request.CurrentExecutionFilePath)
        ' Reached for any nonzero code, after the log entry above is written.
        System.Web.HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=删除版主<b>[" & Request.QueryString("ID") & "]</b>资料成功！")
    End Sub

End Class
