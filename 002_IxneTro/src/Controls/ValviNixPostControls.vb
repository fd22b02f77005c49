' Loads a skin template of topic-management links and points ten named hyperlinks at
' ValviNixPostings.aspx. Each link carries its own Action value plus the current forum and topic
' IDs. Child creation waits until ForumConfig is set, and Topic must be set by then too, because
' the URLs read its TopicID. On postback the template is still built and added, but hidden.
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports IxneTro.Components
Imports IxneTro.ValviNixCheck

Namespace Controls
    ''' <summary>
    ''' Loads the topic-management template and points its links at ValviNixPostings.aspx for this
    ''' forum and topic.
    ''' </summary>
    Public Class ValviNixPostControls
        Inherits System.Web.UI.Control
        Implements System.Web.UI.INamingContainer

        ''' <summary>
        ''' One field is reused for each hyperlink in turn; after InitializeTemplate it holds the
        ''' last one, Punish.
        ''' </summary>
        Private LinkButton As System.Web.UI.WebControls.HyperLink
        Private _Template As String
        ''' <summary>
        ''' Each instance reads the value set on that instance.
        ''' </summary>
        Private _ForumConfig As ForumConfig
        Private _Topic As Components.ValviNixTopicList
        ''' <summary>
        ''' Once children are created, the getter returns the skin-prefixed path rather than the
        ''' value that was set.
        ''' </summary>
        Public Property Template() As String
            Get
                Return _Template
            End Get
            Set(ByVal Value As String)
                _Template = Value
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

            ' The skin path and template name are joined with no separator, so one of the two
            ' values must supply it. The result overwrites _Template itself.
            _Template = _ForumConfig.ValviNixSkin.Template & _Template
            Dim MyForum As Control = CType(Page, System.Web.UI.TemplateControl).LoadControl(_Template)
            InitializeTemplate(MyForum)
            ' The template is hidden rather than left out, so its controls stay in the tree on
            ' postback while rendering nothing.
            If Page.IsPostBack Then
                MyForum.Visible = False
            End If
            Controls.Add(MyForum)
        End Sub

        Private Sub InitializeTemplate(ByVal Ctl As Control)
            ' Each FindControl must find a HyperLink with that exact ID in the template. A missing
            ' ID yields Nothing, and setting NavigateUrl on it then throws NullReferenceException.
            LinkButton = CType(Ctl.FindControl("TopicMode"), System.Web.UI.WebControls.HyperLink)
            ' With ForumID 3 and TopicID 42, this link ends in
            ' "ValviNixPostings.aspx?Action=TopicMode&ForumID=3&TopicID=42", prefixed by the
            ' parent's template directory. The other nine links differ only in their Action value
            ' and the control ID they are found by.
            LinkButton.NavigateUrl = Parent.TemplateSourceDirectory & "ValviNixPostings.aspx?Action=TopicMode&ForumID=" & _ForumConfig.ValviNixForum.ForumID & "&TopicID=" & _Topic.TopicID

            LinkButton = CType(Ctl.FindControl("Repair"), System.Web.UI.WebControls.HyperLink)
            LinkButton.NavigateUrl = Parent.TemplateSourceDirectory & "ValviNixPostings.aspx?Action=Repair&ForumID=" & _ForumConfig.ValviNixForum.ForumID & "&TopicID=" & _Topic.TopicID

            LinkButton = CType(Ctl.FindControl("LockTopic"), System.Web.UI.WebControls.HyperLink)
            LinkButton.NavigateUrl = Parent.TemplateSourceDirectory & "ValviNixPostings.aspx?Action=LockTopic&ForumID=" & _ForumConfig.ValviNixForum.ForumID & "&TopicID=" & _Topic.TopicID

            LinkButton = CType(Ctl.FindControl("UnLockTopic"), System.Web.UI.WebControls.HyperLink)
            LinkButton.NavigateUrl = Parent.TemplateSourceDirectory & "ValviNixPostings.aspx?Action=UnLockTopic&ForumID=" & _ForumConfig.ValviNixForum.ForumID & "&TopicID=" & _Topic.TopicID

            LinkButton = CType(Ctl.FindControl("UpGrade"), System.Web.UI.WebControls.HyperLink)
            LinkButton.NavigateUrl = Parent.TemplateSourceDirectory & "ValviNixPostings.aspx?Action=UpGrade&ForumID=" & _ForumConfig.ValviNixForum.ForumID & "&TopicID=" & _Topic.TopicID

            LinkButton = CType(Ctl.FindControl("DelTopic"), System.Web.UI.WebControls.HyperLink)
            LinkButton.NavigateUrl = Parent.TemplateSourceDirectory & "ValviNixPostings.aspx?Action=DelTopic&ForumID=" & _ForumConfig.ValviNixForum.ForumID & "&TopicID=" & _Topic.TopicID

            LinkButton = CType(Ctl.FindControl("MoveTopic"), System.Web.UI.WebControls.HyperLink)
            LinkButton.NavigateUrl = Parent.TemplateSourceDirectory & "ValviNixPostings.aspx?Action=MoveTopic&ForumID=" & _ForumConfig.ValviNixForum.ForumID & "&TopicID=" & _Topic.TopicID

            LinkButton = CType(Ctl.FindControl("TopTopic"), System.Web.UI.WebControls.HyperLink)
            LinkButton.NavigateUrl = Parent.TemplateSourceDirectory & "ValviNixPostings.aspx?Action=TopTopic&ForumID=" & _ForumConfig.ValviNixForum.ForumID & "&TopicID=" & _Topic.TopicID

            LinkButton = CType(Ctl.FindControl("AwardTopic"), System.Web.UI.WebControls.HyperLink)
            LinkButton.NavigateUrl = Parent.TemplateSourceDirectory & "ValviNixPostings.aspx?Action=AwardTopic&ForumID=" & _ForumConfig.ValviNixForum.ForumID & "&TopicID=" & _Topic.TopicID

            LinkButton = CType(Ctl.FindControl("Punish"), System.Web.UI.WebControls.HyperLink)
            ' Punish is the last of the ten. Adding a link here needs a matching HyperLink ID in
            ' every skin template that is loaded.
            LinkButton.NavigateUrl = Parent.TemplateSourceDirectory & "ValviNixPostings.aspx?Action=Punish&ForumID=" & _ForumConfig.ValviNixForum.ForumID & "&TopicID=" & _Topic.TopicID
        End Sub

    End Class
End Namespace
