Imports IxneTro.Components, IxneTro.Controls, IxneTro.ValviNixCheck, System.Web.UI
Namespace Controls
''' <summary>
''' Loads the skin's topic list template, fills in its category links and pager, and binds the
''' topics to the named repeater.
''' </summary>
Public Class ValviNixTopicList
    Inherits System.Web.UI.Control
    Implements System.Web.UI.INamingContainer

    Private _Template As String
    Private TopicMode As System.Web.UI.WebControls.Literal
    Private _ControlName As String
    ''' <summary>
    ''' Held per instance, so each control reads the value assigned through it.
    ''' </summary>
    Private _ForumConfig As ForumConfig
    Private MyValviNixSplitPage As ValviNixSplitPage
    Private _DataSource As ValviNixTopicGroups
    Private _CurrentPage As Integer

    Public WriteOnly Property CurrentPage() As Integer
        Set(ByVal Value As Integer)
            _CurrentPage = Value
        End Set
    End Property

    Public WriteOnly Property Template() As String
        Set(ByVal Value As String)
            _Template = Value
        End Set
    End Property

    Public WriteOnly Property ControlName() As String
        Set(ByVal Value As String)
            _ControlName = Value
        End Set
    End Property

    Public WriteOnly Property ForumConfig() As ForumConfig
        Set(ByVal Value As ForumConfig)
            _ForumConfig = Value
        End Set
    End Property

    Public WriteOnly Property DataSource() As ValviNixTopicGroups
        Set(ByVal Value As ValviNixTopicGroups)
            _DataSource = Value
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
        Dim MyControl As Control

        MyControl = CType(Page, Page).LoadControl(_ForumConfig.ValviNixSkin.Template & _Template)
        InitializeTemplate(MyControl)
        Me.Controls.Add(MyControl)
    End Sub

    Private Sub InitializeTemplate(ByVal Ctl As Control)
        ' The template must contain a Literal "TopicMode", a ValviNixSplitPage
        ' "MyValviNixSplitPage" and a Repeater whose ID is ControlName, which has no default. If
        ' any is missing, a null reference is thrown.
        TopicMode = CType(Ctl.FindControl("TopicMode"), System.Web.UI.WebControls.Literal)
        TopicMode.Text = ShowTopicMode()

        MyValviNixSplitPage = CType(Ctl.FindControl("MyValviNixSplitPage"), ValviNixSplitPage)
        MyValviNixSplitPage.TotalRec = _DataSource.TopicCount
        ' The page size comes from forum field 10; a zero there makes the pager use 20.
        MyValviNixSplitPage.EveryPage = CType(_ForumConfig.ValviNixForum(10), Integer)
        MyValviNixSplitPage.CurrentPage = _CurrentPage
        ' ForumID is already in the query string, so the pager can append "&Page=".
        MyValviNixSplitPage.FileUrl = "ValviNixTopicList.aspx?ForumID=" & _ForumConfig.ForumID

        Dim MyRepeater As System.Web.UI.WebControls.Repeater
        MyRepeater = CType(Ctl.FindControl(_ControlName), System.Web.UI.WebControls.Repeater)
        MyRepeater.DataSource = _DataSource
        MyRepeater.DataBind()
    End Sub

    Private Function ShowTopicMode() As String
        ' Fields 28, 29 and 30 are parallel comma lists of titles, image paths and option values,
        ' matched by index.
        Dim Title() As String = Split(_ForumConfig.ValviNixForum(28), ",")
        Dim TopicModeImg() As String = Split(_ForumConfig.ValviNixForum(29), ",")
        Dim TopicModeOptionValue() As String = Split(_ForumConfig.ValviNixForum(30), ",")
        Dim i As Integer
        Dim Sb As New System.Text.StringBuilder

        ' The last element is skipped, so each list is expected to end with a comma. "A,B," gives
        ' two links, and a value with no comma gives none.
        If Title.Length > 1 Then
            Sb.Append("专题：")
            For i = 0 To Title.Length - 2
                ' A blank image entry gives only the link, with no picture.
                If TopicModeImg(i).Trim <> "" Then Sb.Append("<img border=""0"" src=""" & TopicModeImg(i) & """>")
                Sb.Append("<a href=""ValviNixTopicList.aspx?ForumID=" & _ForumConfig.ValviNixForum.ForumID & "&TopicMode=" & TopicModeOptionValue(i) & """>" & Title(i) & "</a> ")
            Next
        End If

        ShowTopicMode = Sb.ToString

    End Function

End Class
End Namespace
