Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.HttpContext
Imports System.Text.RegularExpressions

Imports IxneTro.ValviNixCheck
Imports IxneTro.Components

Namespace Controls
    ''' <summary>
    ''' ParseChildren(True) makes markup inside the tag set properties rather than add child
    ''' controls; the real children come from the user control loaded in CreateChildControls.
    ''' </summary>
    <ParseChildren(True)> _
      Public Class ValviNixNewPost
        Inherits Control
        Implements INamingContainer

        ''' <summary>
        ''' These references are filled by InitializeTemplate from the loaded template. When
        ''' _PostType is 4, only Title, IsSign and the editor are looked up, so TopicMode,
        ''' TopicType, IsEmail and TopicAction stay Nothing and may only be read after checking the
        ''' post type.
        ''' </summary>
        Private Title As TextBox
        Private UserName As Literal
        Private TopicMode As ValviNixTopicMode
        Private TopicType As DropDownList
        Private IsSign As CheckBox
        Private IsEmail As RadioButtonList
        Private TopicAction As CheckBoxList

        ''' <summary>
        ''' Holds the template path relative to the skin. CreateChildControls prepends the skin's
        ''' Template folder to this same field, so it must be set before children are created, and
        ''' each creation adds the prefix again.
        ''' </summary>
        Private _Template As String
        Property [Template]() As String
            Get
                Return _Template
            End Get
            Set(ByVal value As String)
                _Template = value
            End Set
        End Property

        ''' <summary>
        ''' 0 is a new topic, 1 a vote, 2 a reply, 3 an edit and 4 a quick reply, as the case
        ''' comments and action labels show. Any other value gets the new-topic label and is saved
        ''' through the plain ValviNixSavePost branch.
        ''' </summary>
        Private _PostType As Byte = 0
        WriteOnly Property [PostType]() As Byte
            Set(ByVal Value As Byte)
                _PostType = Value
            End Set
        End Property

        ''' <summary>
        ''' Must be assigned before children are built, because EnsureChildControls waits for it and
        ''' CreateChildControls, InitializeTemplate and Submit_Post_Save all dereference it without
        ''' a check.
        ''' </summary>
        Private _ForumConfig As ForumConfig
        WriteOnly Property [ForumConfig]() As ForumConfig
            Set(ByVal Value As ForumConfig)
                _ForumConfig = Value
            End Set
        End Property

        ''' <summary>
        ''' Typed as Object because the template may supply either an ImageButton or a Button.
        ''' InitializeTemplate casts by the runtime type name and repeats the same test when it
        ''' wires the Click handler.
        ''' </summary>
        Dim Submit_Post As Object 'ImageButton

        ''' <summary>
        ''' Supplies the post body as Text; in HTML mode its text is passed through Html2Ubb before
        ''' saving.
        ''' </summary>
        Private MyValviNixEditor As ValviNixEditors.ValviNixEditor

        ''' <summary>
        ''' A postback looks up posted fields before the page's Load hands on the config; the
        ''' children wait for it, and the page reads their fields after Load.
        ''' </summary>
        Protected Overrides Sub EnsureChildControls()
            If Not _ForumConfig Is Nothing Then MyBase.EnsureChildControls()
        End Sub

        Protected Overrides Sub CreateChildControls()
            ' The skin folder is prefixed to the template name, for example "A/" and "B.ascx" give
            ' "A/B.ascx", and the result is loaded through the page as a user control.
            _Template = _ForumConfig.ValviNixSkin.Template & _Template
            Dim MyControl As Control = CType(Page, TemplateControl).LoadControl(_Template)
            ' Template lookups run on the loaded control before it is added; FindControl searches
            ' inside it because a user control is its own naming container.
            InitializeTemplate(MyControl)
            ' On postback the template is still loaded, so its controls exist for the posted
            ' values and the click handler, but it is hidden so the form itself is not rendered
            ' again after a submit.
            If Page.IsPostBack Then
                MyControl.Visible = False
            End If
            Controls.Add(MyControl)
        End Sub

        Private Sub InitializeTemplate(ByVal Ctl As Control)
            ' The full type name is compared with both sides lower-cased, so the test ignores
            ' case. The template must contain a control with ID Submit_Post that is an ImageButton
            ' or a Button.
            If Ctl.FindControl("Submit_Post").GetType().ToString().ToLower() = "System.Web.UI.WebControls.ImageButton".ToLower() Then
                Submit_Post = CType(Ctl.FindControl("Submit_Post"), ImageButton)
            Else
                Submit_Post = CType(Ctl.FindControl("Submit_Post"), Button)
            End If
            Title = CType(Ctl.FindControl("Title"), TextBox)

            MyValviNixEditor = CType(Ctl.FindControl("MyValviNixEditor"), ValviNixEditors.ValviNixEditor)
            ' The editor takes its UBB picture path from the current skin.
            MyValviNixEditor.UbbPath = _ForumConfig.ValviNixSkin.UBBPicPath

            IsSign = CType(Ctl.FindControl("IsSign"), CheckBox)
            ' A quick reply template needs only the title, editor and IsSign; every other lookup
            ' is skipped so that template need not contain those controls.
            If _PostType <> 4 Then
                ' When forum setting 17 is "1", the editor runs in HTML mode. GetEditInfo uses the
                ' same setting to choose Ubb2Html, and GetTopicInfo passes it on to
                ' ValviNixReplyPost.
                If _ForumConfig.ValviNixForum(17) = "1" Then
                    MyValviNixEditor.IsHtml = True
                End If
                IsEmail = CType(Ctl.FindControl("IsEmail"), RadioButtonList)
                TopicAction = CType(Ctl.FindControl("TopicAction"), CheckBoxList)
                TopicMode = CType(Ctl.FindControl("TopicMode"), ValviNixTopicMode)
                ' TopicMode receives the forum before its visibility is set for the post type.
                TopicMode.ValviNixForum = _ForumConfig.ValviNixForum
                ' Reply and edit load the stored post here, on first requests and postbacks alike.
                ' Both re-check the query string and hide this control on failure. They rely on
                ' Title and the editor having already been found above, so those lookups must stay
                ' before this block.
                Select Case _PostType
                    Case 0 'New Post
                        TopicMode.Visible = True
                    Case 1 'New Vote
                        TopicMode.Visible = True
                    Case 2 'Reply Post
                        TopicMode.Visible = False
                        GetTopicInfo()
                    Case 3 'Edit Post
                        TopicMode.Visible = False
                        GetEditInfo()
                End Select

                ' TopicType is looked up only for non-quick-reply posts; Submit_Post_Save reads
                ' its SelectedValue under the same condition.
                TopicType = CType(Ctl.FindControl("TopicType"), DropDownList)
            End If
            ' The Click handler is attached only on postback, the only request on which a click
            ' can be raised; the handler chosen matches the event signature of the actual button
            ' type.
            If Page.IsPostBack Then
                If Submit_Post.GetType().ToString().ToLower() = "System.Web.UI.WebControls.ImageButton".ToLower() Then
                    AddHandler CType(Submit_Post, ImageButton).Click, AddressOf Submit_Post_Click
                Else
                    AddHandler CType(Submit_Post, Button).Click, AddressOf Submit_Post_Button_Click
                End If
            Else
                ' One Literal variable is reused for every label. It first shows the user name,
                ' then the action caption, and for votes the LitVoteOption text, so the field ends
                ' up holding whichever literal was set last.
                UserName = CType(Ctl.FindControl("UserName"), Literal)
                UserName.Text = _ForumConfig.ValviNixUser.UserName

                UserName = CType(Ctl.FindControl("LitActionName"), Literal)
                Select Case _PostType
                    Case 0
                        UserName.Text = "发布新主题"
                    Case 1
                        UserName.Text = "发表新投票"
                        UserName = CType(Ctl.FindControl("LitVoteOption"), Literal)
                        ' Forum setting 24 is shown as the vote option text; Submit_Post_Save also
                        ' uses it to cap how many vote lines are kept.
                        UserName.Text = _ForumConfig.ValviNixForum(24)
                    Case 2
                        UserName.Text = "回复帖子"
                    Case 3
                        UserName.Text = "编辑帖子"
                    Case 4
                        UserName.Text = "快速回复"
                    Case Else
                        UserName.Text = "发布新主题"
                End Select
            End If
            If Not Page.IsPostBack Then
                ' The startup script is keyed on this control's ID, so two instances on one page
                ' register separate scripts.
                Page.RegisterStartupScript(ID + "_Script", Client_Script())
            End If
        End Sub

        ''' <summary>
        ''' Every validation runs and adds its message to one list before anything is saved, so the
        ''' user sees all problems at once. Any error leaves the post unsaved and shows the list in
        ''' the parent's MyValviNixMessage control.
        ''' </summary>
        Private Sub Submit_Post_Save()
            Dim Str As String = _ForumConfig.ValviNixUser.UserGroupSetting
            Dim JustRaiseError As Boolean
            Dim MyError As Components.ValviNixMessage
            ' The group settings string is split on both Chr(0) and commas; indices 18, 25 and 26
            ' are read later for the topic actions. GetEditInfo splits the same string on commas
            ' only.
            Dim UserGroupSetting As String() = Str.Split(New Char() {Chr(0), ","c})
            Dim MyValviNixMessages As New ValviNixMessages()
            ' A UserID of zero or less is rejected with a login message but validation continues,
            ' so other errors are reported too.
            If _ForumConfig.ValviNixUser.UserID <= 0 Then
                JustRaiseError = True
                MyError = New Components.ValviNixMessage()
                MyError.Message = "你没有发帖的权限，请登陆或者联系管理员。"
                MyValviNixMessages.Add(MyError)
            End If
            If _PostType <> 4 Then
                ' Quick replies have no title, so the title checks are skipped for them. Length is
                ' the trimmed character count compared with forum setting 14; with a limit of
                ' "50", a 51-character title is rejected.
                If Title.Text.Trim = "" Then
                    JustRaiseError = True
                    MyError = New Components.ValviNixMessage()
                    MyError.Message = "帖子主题不能为空。"
                    MyValviNixMessages.Add(MyError)
                Else
                    If Title.Text.Trim.ToCharArray().Length > CInt(_ForumConfig.ValviNixForum(14)) Then
                        JustRaiseError = True
                        MyError = New Components.ValviNixMessage()
                        MyError.Message = "帖子主题长度不能大于<b>" & _ForumConfig.ValviNixForum(14) & "</b>个字节。"
                        MyValviNixMessages.Add(MyError)
                    End If
                End If
            End If
            ' Emptiness is tested on the trimmed text, but the length limit from forum setting 20
            ' is applied to the untrimmed text, so surrounding whitespace counts toward the limit.
            If MyValviNixEditor.Text.Trim = "" Then
                JustRaiseError = True
                MyError = New Components.ValviNixMessage()
                MyError.Message = "帖子内容不能为空，请输入帖子内容。"
                MyValviNixMessages.Add(MyError)
            Else
                If MyValviNixEditor.Text.ToCharArray().Length > CInt(_ForumConfig.ValviNixForum(20)) Then
                    JustRaiseError = True
                    MyError = New Components.ValviNixMessage()
                    MyError.Message = "帖子内容不能大于<b>" & _ForumConfig.ValviNixForum(20) & "Byte</b>，请分几次输入帖子内容。"
                    MyValviNixMessages.Add(MyError)
                End If
            End If

            ' Test For Post Limit(接受发帖用的时间频率限制)
            If CInt(_ForumConfig.ValviNixForum(23)) > 0 Then
                ' Element 2 of the session's UserID value holds the last successful post time,
                ' stored as text when a save succeeds and read back with CDate. With a setting of
                ' 30 and a last post 20 seconds ago, DateDiff gives 20, which is below 30, so an
                ' error is added. Without that session value the check is skipped.
                If Not IsNothing(HttpContext.Current.Session("UserID")) Then
                    If DateDiff("s", CDate(HttpContext.Current.Session("UserID")(2)), Now) < CInt(_ForumConfig.ValviNixForum(23)) Then
                        JustRaiseError = True
                        MyError = New Components.ValviNixMessage()
                        MyError.Message = "本版面限制<b>" & _ForumConfig.ValviNixForum(23) & "秒</b>内不能重复发帖。"
                        MyValviNixMessages.Add(MyError)
                    End If
                End If
            End If

            If _PostType = 1 Then
                ' Pipe characters are removed before testing because they are stripped from vote
                ' lines anyway; a field containing only pipes and spaces counts as empty.
                If HttpContext.Current.Request.Form("VoteContent").Replace("|", "").Trim = "" Then
                    JustRaiseError = True
                    MyError = New Components.ValviNixMessage()
                    MyError.Message = "投票内容不能为空，请输入投票内容。"
                    MyValviNixMessages.Add(MyError)
                End If
            End If

            If JustRaiseError Then
                ' On error the message list is bound to the parent's message control. A quick
                ' reply also hides the parent's MyValviNixShowPost control.
                DirectCast(Parent.FindControl("MyValviNixMessage"), ValviNixMessage).DataSource = MyValviNixMessages
                Parent.FindControl("MyValviNixMessage").Visible = True
                If _PostType = 4 Then
                    Parent.FindControl("MyValviNixShowPost").Visible = False
                End If
            Else
                Dim Request As HttpRequest = HttpContext.Current.Request

                Dim NewTopic As New ValviNixPost()
                NewTopic.UserPassword = _ForumConfig.ValviNixUser.UserPassword
                NewTopic.Expression = Request.Form("Expression")
                ' Single quotes are doubled, and "$" and "|" become their full-width forms; for
                ' example "a'b|c" becomes "a''b｜c".
                NewTopic.Title = Title.Text.Trim.Replace("'", "''").Replace("$", "＄").Replace("|", "｜")
                ' Quotes are doubled before Html2Ubb runs, so the conversion works on the escaped
                ' text.
                NewTopic.Content = Html2Ubb(MyValviNixEditor.Text.Trim.Replace("'", "''"))

                Dim TmpIncUBB As New ValviNixUBB.IncUBB
                ' The code list returned by UBBInc always gets "39," appended.
                NewTopic.UBBCodes = TmpIncUBB.UBBInc(NewTopic.Content) + "39,"
                TmpIncUBB = Nothing
                ' Length is measured after escaping and conversion, so each doubled quote counts
                ' as two characters.
                NewTopic.Length = NewTopic.Content.ToCharArray().Length

                NewTopic.ForumID = _ForumConfig.ValviNixForum.ForumID
                NewTopic.ForumParentStr = _ForumConfig.ValviNixForum.ParentStr
                NewTopic.AreaTopList = _ForumConfig.ValviNixForum.AreaTopList
                NewTopic.TopTopicList = _ForumConfig.CIxneTro.TopTopicList
                NewTopic.PostTable = _ForumConfig.CIxneTro.DefaultTable

                ' IsSign is only ever set to True here; an unchecked box leaves the ValviNixPost
                ' default in place.
                If IsSign.Checked Then
                    NewTopic.IsSign = True
                End If
                If _PostType <> 4 Then
                    NewTopic.IsEmail = CByte(IsEmail.SelectedIndex)
                    ' The selected action index is honored only if the group setting at index 18,
                    ' 25 or 26 is 1. Index 1 sets IsTop to 1 and index 2 sets it to 3; no
                    ' selection (-1) leaves every flag at its default.
                    Select Case TopicAction.SelectedIndex
                        Case 0
                            If CInt(UserGroupSetting(18)) = 1 Then
                                NewTopic.IsLocked = 1
                            End If
                        Case 1
                            If CInt(UserGroupSetting(25)) = 1 Then
                                NewTopic.IsTop = 1
                            End If
                        Case 2
                            If CInt(UserGroupSetting(26)) = 1 Then
                                NewTopic.IsTop = 3
                            End If
                    End Select
                    ' TopicMode is read from the raw form field, while TopicType comes from the
                    ' dropdown's selected value.
                    NewTopic.TopicMode = CByte(Request.Form("TopicMode"))
                    NewTopic.TopicType = CByte(TopicType.SelectedValue)
                End If
                ' Posts by users with none of the three master flags are left unpassed when forum
                ' setting 19 is 1; posts by masters keep the ValviNixPost default.
                If Not (_ForumConfig.ValviNixUser.Master Or _ForumConfig.ValviNixUser.IsForumMaster Or _ForumConfig.ValviNixUser.SuperForumMaster) Then
                    If CInt(_ForumConfig.ValviNixForum(19)) = 1 Then
                        NewTopic.IsPassed = False
                    End If
                End If
                NewTopic.TopicAuthor = _ForumConfig.ValviNixUser.UserName
                NewTopic.PostType = _PostType

                'Upload
                If Request.Form("UpFileRename").Trim <> "" Then
                    NewTopic.IsUpLoad = 1
                    ' The characters ', ; and -- are stripped, then the final character is
                    ' removed; for example "x.jpg," becomes "x.jpg".
                    NewTopic.UpFileInfo = Request.Form("UpFileRename").Trim.Replace("'", "").Replace(";", "").Replace("--", "")
                    NewTopic.UpFileInfo = NewTopic.UpFileInfo.Remove(NewTopic.UpFileInfo.Length - 1, 1)
                End If

                Dim [Goto] As ValviNixGoto
                Dim i As Integer
                If _PostType = 1 Then 'Is Vote
                    NewTopic.IsVote = True
                    Dim VoteInfo As New ValviNixVote()
                    ' A TimeOut of 0 makes the vote run for 20 years from now. Any other value is
                    ' a number of days, fractions included, so "1.5" ends the vote 36 hours from
                    ' now.
                    If CDbl(Request.Form("TimeOut")) = 0 Then
                        VoteInfo.TimeOut = Now.AddYears(20)
                    Else
                        VoteInfo.TimeOut = Now.AddDays(CDbl(Request.Form("TimeOut")))
                    End If
                    VoteInfo.VoteType = CByte(Request.Form("VoteType"))

                    ' Each threshold is 0 when its field is empty or fails ValviNixIsInteger;
                    ' otherwise it is converted with CInt.
                    If Request.Form("UserPostCount") = "" Then
                        VoteInfo.PostCount = 0
                    Else
                        If Not _ForumConfig.ValviNixIsInteger(Request.Form("UserPostCount")) Then
                            VoteInfo.PostCount = 0
                        Else
                            VoteInfo.PostCount = CInt(Request.Form("UserPostCount"))
                        End If
                    End If

                    If Request.Form("UserMoney") = "" Then
                        VoteInfo.UserMoney = 0
                    Else
                        If Not _ForumConfig.ValviNixIsInteger(Request.Form("UserMoney")) Then
                            VoteInfo.UserMoney = 0
                        Else
                            VoteInfo.UserMoney = CInt(Request.Form("UserMoney"))
                        End If
                    End If
                    If Request.Form("UserExperience") = "" Then
                        VoteInfo.UserExperience = 0
                    Else
                        If Not _ForumConfig.ValviNixIsInteger(Request.Form("UserExperience")) Then
                            VoteInfo.UserExperience = 0
                        Else
                            VoteInfo.UserExperience = CInt(Request.Form("UserExperience"))
                        End If
                    End If

                    Dim VoteCount As Integer = 0
                    ' Vote lines are split on CRLF after pipes are removed; empty lines and lines
                    ' of a single space are skipped. The count limit is checked after every line.
                    ' With lines "A", "", "B", "C" and a limit of 2, VoteContent becomes "A|B|"
                    ' and the loop stops before "C".
                    Dim UserSplit As String() = Split((Request.Form("VoteContent").Replace("|", "")), vbCrLf)
                    For i = 0 To UserSplit.Length - 1
                        If UserSplit(i) <> "" And UserSplit(i) <> " " Then
                            VoteInfo.VoteContent = "" + VoteInfo.VoteContent + "" + UserSplit(i) + "|"
                            VoteCount = VoteCount + 1
                        End If
                        If VoteCount >= CInt(_ForumConfig.ValviNixForum(24)) Then
                            Exit For
                        End If
                    Next
                    ' One "0|" is added per kept line, so the counts string always has as many
                    ' entries as VoteContent; two options give "0|0|".
                    For i = 1 To VoteCount
                        VoteInfo.VoteCount = "" + VoteInfo.VoteCount + "0|"
                    Next
                    ' The trailing separator is removed from both strings, turning "A|B|" into
                    ' "A|B" and "0|0|" into "0|0".
                    VoteInfo.VoteContent = VoteInfo.VoteContent.Remove(VoteInfo.VoteContent.Length - 1, 1)
                    VoteInfo.VoteCount = VoteInfo.VoteCount.Remove(VoteInfo.VoteCount.Length - 1, 1)
                    [Goto] = _ForumConfig.IIxneTroData.ValviNixSavePost(NewTopic, VoteInfo)
                ElseIf _PostType = 2 Or _PostType = 4 Then 'Is Reply
                    ' Replies and quick replies need a numeric TopicID. With no ReplyID, the reply
                    ' is attached to the topic itself as its parent.
                    If Not ChkRequest() Then
                        MyError = New Components.ValviNixMessage()
                        MyError.Message = "请指定正确的参数。"
                        MyValviNixMessages.Add(MyError)
                        DirectCast(Parent.FindControl("MyValviNixMessage"), ValviNixMessage).DataSource = MyValviNixMessages
                        Parent.FindControl("MyValviNixMessage").Visible = True
                    Else
                        NewTopic.TopicID = CInt(Request.QueryString("TopicID"))

                        If Request.QueryString("ReplyID") = "" Then
                            NewTopic.ParentID = NewTopic.TopicID
                        Else
                            NewTopic.ParentID = CInt(Request.QueryString("ReplyID"))
                        End If
                        [Goto] = _ForumConfig.IIxneTroData.ValviNixSaveReply(NewTopic)
                    End If
                ElseIf _PostType = 3 Then 'Is Edit
                    ' An edit needs both TopicID and ReplyID; ReplyID becomes the PostID to
                    ' update.
                    If Not ChkEditRequest() Then
                        MyError = New Components.ValviNixMessage()
                        MyError.Message = "请指定正确的参数。"
                        MyValviNixMessages.Add(MyError)
                        DirectCast(Parent.FindControl("MyValviNixMessage"), ValviNixMessage).DataSource = MyValviNixMessages
                        Parent.FindControl("MyValviNixMessage").Visible = True
                    Else
                        NewTopic.TopicID = CInt(Request.QueryString("TopicID"))
                        NewTopic.PostID = CInt(Request.QueryString("ReplyID"))
                        [Goto] = _ForumConfig.IIxneTroData.ValviNixSaveEdit(NewTopic)
                    End If

                Else 'Is Topic
                    [Goto] = _ForumConfig.IIxneTroData.ValviNixSavePost(NewTopic)
                End If

                ' On success, the session time used by the repeat-post limit is updated. Forum
                ' setting 27 then picks the refresh target: 1 is the forum home, 2 is the topic
                ' list, and 3 or any other value is the new post.
                If [Goto].IsOk Then
                    HttpContext.Current.Session("UserID")(2) = Now.ToString()
                    MyError = New Components.ValviNixMessage()
                    Select Case CByte(_ForumConfig.ValviNixForum(27))
                        Case 1
                            MyError.Message = "你可以选择以下操作，否则系统将在3秒内自动转到论坛首页。"
                            ' The meta refresh is written straight to the response, so it is
                            ' emitted ahead of the page's rendered output.
                            HttpContext.Current.Response.Write("<meta http-equiv=refresh content=""3;URL=IxneTro.aspx"">")
                        Case 2
                            MyError.Message = "你可以选择以下操作，否则系统将在3秒内自动转到你所发表的版面。"
                            HttpContext.Current.Response.Write("<meta http-equiv=refresh content=""3;URL=ValviNixTopicList.aspx?ForumID=" & _ForumConfig.ValviNixForum.ForumID & "&Page=1"">")
                        Case 3
                            MyError.Message = "你可以选择以下操作，否则系统将在3秒内自动转到你所发表的帖子。"
                            ' The current Page query value is URL-encoded before it goes into the
                            ' link; ForumID, TopicID and ReplyID are inserted as they are.
                            HttpContext.Current.Response.Write("<meta http-equiv=refresh content=""3;URL=ValviNixShowPost.aspx?ForumID=" & _ForumConfig.ValviNixForum.ForumID & "&TopicID=" & [Goto].TopicID & "&ReplyID=" & [Goto].ReplyID & "&Page=" & HttpUtility.UrlEncode(HttpContext.Current.Request.QueryString("Page")) & """>")
                        Case Else
                            MyError.Message = "你可以选择以下操作，否则系统将在3秒内自动转到你所发表的帖子。"
                            HttpContext.Current.Response.Write("<meta http-equiv=refresh content=""3;URL=ValviNixShowPost.aspx?ForumID=" & _ForumConfig.ValviNixForum.ForumID & "&TopicID=" & [Goto].TopicID & "&ReplyID=" & [Goto].ReplyID & "&Page=" & HttpUtility.UrlEncode(HttpContext.Current.Request.QueryString("Page")) & """>")
                    End Select
                    ' The success list holds the redirect notice followed by three links: forum
                    ' home, the forum's topic list and the new post.
                    MyValviNixMessages.Add(MyError)

                    MyError = New Components.ValviNixMessage
                    MyError.Message = "<a href=""IxneTro.aspx"">论坛首页</a>"
                    MyValviNixMessages.Add(MyError)

                    MyError = New Components.ValviNixMessage
                    MyError.Message = "<a href=""ValviNixTopicList.aspx?ForumID=" & _ForumConfig.ValviNixForum.ForumID & "&Page=1"">" & _ForumConfig.ValviNixForum.ForumName & "</a>"
                    MyValviNixMessages.Add(MyError)

                    MyError = New Components.ValviNixMessage
                    MyError.Message = "<a href=""ValviNixShowPost.aspx?ForumID=" & _ForumConfig.ValviNixForum.ForumID & "&TopicID=" & [Goto].TopicID & "&ReplyID=" & [Goto].ReplyID & "&Page=" & HttpUtility.UrlEncode(HttpContext.Current.Request.QueryString("Page")) & """>你发表的帖子</a>"
                    MyValviNixMessages.Add(MyError)
                    If _PostType = 4 Then
                        Parent.FindControl("MyValviNixShowPost").Visible = False
                    End If

                    DirectCast(Parent.FindControl("MyValviNixMessage"), ValviNixMessage).DataSource = MyValviNixMessages
                    ' MessageType 1 marks the list as a success result; error paths leave the type
                    ' unchanged.
                    DirectCast(Parent.FindControl("MyValviNixMessage"), ValviNixMessage).MessageType = 1
                    Parent.FindControl("MyValviNixMessage").Visible = True
                End If
                NewTopic = Nothing
            End If
            MyError = Nothing
            MyValviNixMessages = Nothing
        End Sub

        Private Sub Submit_Post_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs)
            Submit_Post_Save()
        End Sub

        Private Sub Submit_Post_Button_Click(ByVal sender As Object, ByVal e As EventArgs)
            Submit_Post_Save()
        End Sub

        ''' <summary>
        ''' The parameter is typed Object so a DBNull value can be detected and return an empty
        ''' string. Matching ignores case. For example, "&lt;P&gt;Hi&amp;nbsp;there&lt;/P&gt;"
        ''' becomes "Hi", a tab, "there" and two line feeds.
        ''' </summary>
        Private Function Html2Ubb(ByVal str As Object) As String
            If IsDBNull(str) Then
                Return ""
            End If
            If CType(str, String) = "" Then
                Return ""
            End If

            str = Regex.Replace(CType(str, String), "(&nbsp;)", vbTab, RegexOptions.IgnoreCase)
            str = Regex.Replace(CType(str, String), "(<p>)", "", RegexOptions.IgnoreCase)
            str = Regex.Replace(CType(str, String), "(<\/p>)", vbLf & vbLf, RegexOptions.IgnoreCase)
            str = Regex.Replace(CType(str, String), "(<STRONG>)", "<b>", RegexOptions.IgnoreCase)
            str = Regex.Replace(CType(str, String), "(<\/STRONG>)", "</b>", RegexOptions.IgnoreCase)
            Return CType(str, String)
        End Function

        ''' <summary>
        ''' For votes, the script shows the template elements votetr1 and votetr2; for every other
        ''' post type the script block is empty.
        ''' </summary>
        Private Function Client_Script() As String
            Dim Script As String = "<script language=""javascript"">" & vbLf
            Select Case _PostType
                Case 1
                    Script += "var voteobj1=document.getElementById(""votetr1"");" & vbLf & "var voteobj2=document.getElementById(""votetr2"");" & vbLf & "voteobj1.style.display='block';" & vbLf & "voteobj2.style.display='block';"
            End Select
            Script += "</script>"
            Return Script
        End Function

        ''' <summary>
        ''' TopicID is required and must pass ValviNixIsInteger. ReplyID is optional but must also
        ''' be an integer when present. Used for replies and quick replies.
        ''' </summary>
        Private Function ChkRequest() As Boolean
            Dim Request As HttpRequest = HttpContext.Current.Request
            If Request.QueryString("TopicID") = "" Then
                Return False
            End If
            If Not _ForumConfig.ValviNixIsInteger(Request.QueryString("TopicID")) Then
                Return False
            End If
            If Request.QueryString("ReplyID") <> "" Then
                If Not _ForumConfig.ValviNixIsInteger(Request.QueryString("ReplyID")) Then
                    Return False
                End If
            End If
            Return True
        End Function

        ''' <summary>
        ''' Stricter than ChkRequest: an edit needs both TopicID and ReplyID present and numeric.
        ''' </summary>
        Private Function ChkEditRequest() As Boolean
            Dim Request As HttpRequest = HttpContext.Current.Request
            If Request.QueryString("TopicID") = "" Then
                Return False
            End If
            If Not _ForumConfig.ValviNixIsInteger(Request.QueryString("TopicID")) Then
                Return False
            End If
            If Request.QueryString("ReplyID") = "" Then
                Return False
            End If
            If Not _ForumConfig.ValviNixIsInteger(Request.QueryString("ReplyID")) Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Fills the title from the post being answered and, when Action is "Quote", the editor
        ''' body. Invalid parameters or a failed lookup hide this control and show the parent's
        ''' message control.
        ''' </summary>
        Private Sub GetTopicInfo()
            Dim MyError As Components.ValviNixMessage
            Dim MyValviNixMessages As New ValviNixMessages()
            If Not ChkRequest() Then
                MyError = New Components.ValviNixMessage()
                MyError.Message = "请指定正确的参数。"
                MyValviNixMessages.Add(MyError)
                DirectCast(Parent.FindControl("MyValviNixMessage"), ValviNixMessage).DataSource = MyValviNixMessages
                Parent.FindControl("MyValviNixMessage").Visible = True
                Me.Visible = False
            Else
                Dim Request As HttpRequest = HttpContext.Current.Request
                Dim ReplyID As Int32
                ' Without a ReplyID the topic's own ID is used, so the lookup targets the first
                ' post.
                If Request.QueryString("ReplyID") <> "" Then
                    ReplyID = CInt(Request.QueryString("ReplyID"))
                Else
                    ReplyID = CInt(Request.QueryString("TopicID"))
                End If
                ' The Action value and forum setting 17 are passed through to the data layer,
                ' which also receives the current user to decide access.
                Dim ReplyPost As ValviNixPost = _ForumConfig.IIxneTroData.ValviNixReplyPost(CInt(Request.QueryString("TopicID")), ReplyID, Request.QueryString("Action"), _ForumConfig.ValviNixUser, CByte(_ForumConfig.ValviNixForum(17)))
                ' A positive TopicID means success. The values 0, -1, -2 and -3 map to not found,
                ' locked, post missing and no reply right; any other non-positive value gives a
                ' message with no text.
                If ReplyPost.TopicID > 0 Then
                    Title.Text = ReplyPost.Title
                    If Request.QueryString("Action") = "Quote" Then
                        MyValviNixEditor.Text = ReplyPost.Content
                    End If
                Else
                    MyError = New Components.ValviNixMessage()
                    Select Case ReplyPost.TopicID
                        Case 0
                            MyError.Message = "没有找到这个主题，该主题不存在或者已经被管理员删除。"
                        Case -1
                            MyError.Message = "该主题已经锁定并且你不是管理组成员，没有回复的权限。"
                        Case -2
                            MyError.Message = "没有找到该帖子，该帖子不存在或者已经被管理员删除。"
                        Case -3
                            MyError.Message = "你没有回复自己或者他人主题的权限。"
                    End Select
                    MyValviNixMessages.Add(MyError)
                    Me.Visible = False
                    DirectCast(Parent.FindControl("MyValviNixMessage"), ValviNixMessage).DataSource = MyValviNixMessages
                    Parent.FindControl("MyValviNixMessage").Visible = True
                End If
            End If
            MyError = Nothing
            MyValviNixMessages = Nothing
        End Sub

        ''' <summary>
        ''' Loads a post for editing and checks the right to edit it. Any failure hides this control
        ''' and shows the parent's message list; on success the title and editor are filled.
        ''' </summary>
        Private Sub GetEditInfo()
            Dim MyError As Components.ValviNixMessage
            Dim MyValviNixMessages As New ValviNixMessages()
            Dim JustRaiseError As Boolean = False
            Dim EditPost As ValviNixPost = Nothing
            If Not ChkEditRequest() Then
                JustRaiseError = True
                MyError = New Components.ValviNixMessage()
                MyError.Message = "请指定正确的参数。"
                MyValviNixMessages.Add(MyError)
            Else
                Dim Request As HttpRequest = HttpContext.Current.Request
                EditPost = _ForumConfig.IIxneTroData.ValviNixGetEditPost(CInt(Request.QueryString("TopicID")), CInt(Request.QueryString("ReplyID")))
                ' Both IDs are checked, and either one being 0 means the post was not found.
                If EditPost.TopicID = 0 Or EditPost.PostID = 0 Then
                    JustRaiseError = True
                    MyError = New Components.ValviNixMessage()
                    MyError.Message = "没有找到你所指定的帖子，请指定正确的参数。"
                    MyValviNixMessages.Add(MyError)
                Else
                    Dim IsRight As Boolean = False
                    Dim UserGroupSetting As String() = Split(_ForumConfig.ValviNixUser.UserGroupSetting, ",")
                    ' An author may edit their own post only when group setting 15 is "1". For
                    ' anyone else, one of the three master flags is required and group setting 29
                    ' must be "1".
                    If EditPost.TopicAuthor = _ForumConfig.ValviNixUser.UserName Then
                        If UserGroupSetting(15) = "1" Then
                            IsRight = True
                        Else
                            IsRight = False
                        End If
                    Else
                        If _ForumConfig.ValviNixUser.Master Or _ForumConfig.ValviNixUser.IsForumMaster Or _ForumConfig.ValviNixUser.SuperForumMaster Then
                            If UserGroupSetting(29) = "1" Then
                                IsRight = True
                            Else
                                IsRight = False
                            End If
                        Else
                            IsRight = False
                        End If
                        ' For someone else's post with RootID below 4, editing is denied when the
                        ' user's group ID is equal to or greater than RootID. With RootID 2, group
                        ' 3 is denied while group 1 keeps the earlier result.
                        If EditPost.RootID < 4 And _ForumConfig.ValviNixUser.UserGroupID = EditPost.RootID Then
                            IsRight = False
                        ElseIf EditPost.RootID < 4 And _ForumConfig.ValviNixUser.UserGroupID > EditPost.RootID Then
                            IsRight = False
                        End If
                    End If
                    If Not IsRight Then
                        JustRaiseError = True
                        MyError = New Components.ValviNixMessage()
                        MyError.Message = "你没有足够的权限编辑此帖子。"
                        MyValviNixMessages.Add(MyError)
                    End If
                End If
            End If
            If JustRaiseError Then
                DirectCast(Parent.FindControl("MyValviNixMessage"), ValviNixMessage).DataSource = MyValviNixMessages
                Parent.FindControl("MyValviNixMessage").Visible = True
                Me.Visible = False
            Else
                Title.Text = EditPost.Title
                If _ForumConfig.ValviNixForum(17) = "1" Then
                    ' In HTML mode, the stored text is first turned back into paragraph markup. In
                    ' both modes the result is HTML-encoded before it is placed in the editor.
                    MyValviNixEditor.Text = HttpUtility.HtmlEncode(Ubb2Html(EditPost.Content))
                Else
                    MyValviNixEditor.Text = HttpUtility.HtmlEncode(EditPost.Content)
                End If
            End If
            EditPost = Nothing
            MyError = Nothing
            MyValviNixMessages = Nothing
        End Sub

        ''' <summary>
        ''' Partly reverses Html2Ubb: tabs become &amp;nbsp; and each double line feed becomes
        ''' "&lt;/p&gt;&lt;p&gt;". For example, "a" and "b" separated by two line feeds become
        ''' "a&lt;/p&gt;&lt;p&gt;b"; no opening &lt;p&gt; is added, and an empty string stays empty.
        ''' </summary>
        Private Function Ubb2Html(ByVal str As String) As String
            If str <> "" Then
                str = Replace(str, vbTab, "&nbsp;")
                str = Replace(str, vbLf & vbLf, "</p><p>")
                Return str
            Else
                Return ""
            End If
        End Function
    End Class
End Namespace
