' Builds the post view of a topic from a skin template. It fills the title, hands the read count
' to a text-substitution control, sets up two pagers from the post count and the Page query value,
' shows a vote panel only for vote topics, and binds the posts repeater. Child creation waits for
' ForumConfig, and Topic and DataSource must already be set because InitializeTemplate reads both.
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports IxneTro.Components
Imports IxneTro.ValviNixCheck

Namespace Controls
    Public Class ValviNixShowPost
        Inherits System.Web.UI.Control
        Implements System.Web.UI.INamingContainer
        Private ShowTitle As System.Web.UI.WebControls.Literal
        Private _Template As String
        Private _DataSource As ValviNixShowPostGroups
        ''' <summary>
        ''' Each instance keeps the value set on it.
        ''' </summary>
        Private _ForumConfig As ForumConfig
        Private _Topic As Components.ValviNixTopicList
        Private MyValviNixCommon As ValviNixCommon
        Private MyValviNixShowVote As ValviNixShowVote
        ''' <summary>
        ''' Both pagers have the same type and receive identical settings, so they always show the
        ''' same page.
        ''' </summary>
        Private MyValviNixSplitPage As ValviNixSplitPage2
        Private MyValviNixSplitPage2 As ValviNixSplitPage2

        Public WriteOnly Property Template() As String
            Set(ByVal Value As String)
                _Template = Value
            End Set
        End Property
        Public WriteOnly Property DataSource() As ValviNixShowPostGroups
            Set(ByVal Value As ValviNixShowPostGroups)
                _DataSource = Value
            End Set
        End Property
        Public WriteOnly Property ForumConfig() As ForumConfig
            Set(ByVal Value As ForumConfig)
                _ForumConfig = Value
            End Set
        End Property
        Public WriteOnly Property Topic() As Components.ValviNixTopicList
            Set(ByVal Value As Components.ValviNixTopicList)
                _Topic = Value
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

            ' Overwrites _Template with the skin-prefixed path, the same way the vote and
            ' post-control classes do.
            _Template = _ForumConfig.ValviNixSkin.Template & _Template
            Dim MyForum As Control = CType(Page, System.Web.UI.TemplateControl).LoadControl(_Template)
            InitializeTemplate(MyForum)
            Controls.Add(MyForum)
        End Sub

        Private Sub InitializeTemplate(ByVal Ctl As Control)
            ShowTitle = CType(Ctl.FindControl("ShowTitle"), System.Web.UI.WebControls.Literal)
            ' The page has HTML-encoded the title already and wrapped it in its type's colour.
            ShowTitle.Text = _Topic.Title

            MyValviNixCommon = CType(Ctl.FindControl("MyValviNixCommon"), ValviNixCommon)
            ' The read count becomes the single replacement value. The common control's OldText
            ' must therefore supply at least one entry, and only its first entry is substituted.
            MyValviNixCommon.ReplaceText = _Topic.ReadCount.ToString

            MyValviNixShowVote = CType(Ctl.FindControl("MyValviNixShowVote"), ValviNixShowVote)

            MyValviNixSplitPage = CType(Ctl.FindControl("MyValviNixSplitPage"), ValviNixSplitPage2)
            MyValviNixSplitPage.TotalRec = _DataSource.PostCount
            ' CInt on this forum item means it must hold a number; that number is the page size
            ' both pagers receive.
            MyValviNixSplitPage.EveryPage = CInt(_ForumConfig.ValviNixForum.Item(11))

            MyValviNixSplitPage2 = CType(Ctl.FindControl("MyValviNixSplitPage2"), ValviNixSplitPage2)
            MyValviNixSplitPage2.TotalRec = _DataSource.PostCount
            MyValviNixSplitPage2.EveryPage = CInt(_ForumConfig.ValviNixForum.Item(11))

            ' A missing Page value comes back as Nothing, which VB treats as equal to an empty
            ' string, so both missing and empty mean page 1. A non-numeric value makes CInt throw.
            If HttpContext.Current.Request.QueryString("Page") = "" Then
                MyValviNixSplitPage.CurrentPage = 1
                MyValviNixSplitPage2.CurrentPage = 1
            Else
                MyValviNixSplitPage.CurrentPage = CInt(HttpContext.Current.Request.QueryString("Page"))
                MyValviNixSplitPage2.CurrentPage = CInt(HttpContext.Current.Request.QueryString("Page"))
            End If

            ' TopicID is read again from the query string and URL-encoded, not taken from Topic;
            ' the Page parameter is not part of this URL.
            MyValviNixSplitPage.FileUrl = "ValviNixShowPost.aspx?ForumID=" & _ForumConfig.ValviNixForum.ForumID & "&TopicID=" & HttpUtility.UrlEncode(HttpContext.Current.Request.QueryString("TopicID"))
            MyValviNixSplitPage2.FileUrl = "ValviNixShowPost.aspx?ForumID=" & _ForumConfig.ValviNixForum.ForumID & "&TopicID=" & HttpUtility.UrlEncode(HttpContext.Current.Request.QueryString("TopicID"))

            ' For non-vote topics the vote control is hidden and never gets a ForumConfig, so its
            ' EnsureChildControls never builds its template.
            If _Topic.IsVote Then
                MyValviNixShowVote.Visible = True
                MyValviNixShowVote.ForumConfig = _ForumConfig
                ' Config and data are both set here, before anything asks the vote control for its
                ' children, so its repeater binds this vote list.
                MyValviNixShowVote.DataSource = _ForumConfig.IIxneTroData.ValviNixVoteList(_Topic.VoteID)
            Else
                MyValviNixShowVote.Visible = False
            End If
            Dim ItemList As System.Web.UI.WebControls.Repeater
            ' The posts repeater ID is fixed in code, unlike in the classes that take a
            ' ControlName.
            ItemList = CType(Ctl.FindControl("ValviNixShowPost"), System.Web.UI.WebControls.Repeater)
            ItemList.DataSource = _DataSource
            ItemList.DataBind()
        End Sub

    End Class
End Namespace
