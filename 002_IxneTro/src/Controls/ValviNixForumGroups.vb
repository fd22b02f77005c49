Imports IxneTro.Components 
Imports IxneTro.Components.DataProvider
Imports IxneTro.Components.Utils

Namespace Controls
    '=================================================================
    '定义 类 'ValviNixForumGroups'
    '=================================================================
    Public Class ValviNixForumGroups
        Inherits System.Web.UI.Control
        Implements System.Web.UI.INamingContainer

        ''' <summary>
        ''' _ForumID selects what the outer list shows: a positive value picks that one forum, zero
        ''' or less picks every top-level forum.
        ''' </summary>
        Private _ForumID As Integer, _Template As String
        '定义一个空的 DataSource,用于接收数据
        Private _DataSource As Object
        Public Property ForumID() As Integer
            Get
                ForumID = _ForumID
            End Get
            Set(ByVal Value As Integer)
                _ForumID = Value
            End Set
        End Property
        Public Property Template() As String
            Get
                Template = _Template
            End Get
            Set(ByVal Value As String)
                _Template = Value
            End Set
        End Property

        ''' <summary>
        ''' Must be an ArrayList of ValviNixForum objects; both filters cast it that way and read
        ''' ForumID and ParentID from each entry.
        ''' </summary>
        Public WriteOnly Property DataSource() As Object
            Set(ByVal Value As Object)
                _DataSource = Value
            End Set
        End Property

        Protected Overrides Sub CreateChildControls()

            '将模板装入一个临时控件
            Dim Ctl As System.Web.UI.Control
            ' _Template is used as a full path, unlike the skin-relative templates of the other
            ' controls here.
            Ctl = Page.LoadControl(_Template)
            
            '对该控件进行初始化
            InitializeTemplate(Ctl)

            '加入到控件集合
            Me.Controls.Add(Ctl)

        End Sub

        ''' <summary>
        ''' The template needs a Repeater with ID ValviNixForumClass whose item template holds a
        ''' Repeater with ID ValviNixForumChild.
        ''' </summary>
        Private Sub InitializeTemplate(ByVal Ctl As System.Web.UI.Control)

            Dim Rep As System.Web.UI.WebControls.Repeater, TemploopRep As System.Web.UI.WebControls.Repeater, I As Integer, RepForum As ValviNixForum
            Rep = CType(Ctl.FindControl("ValviNixForumClass"), System.Web.UI.WebControls.Repeater)
            Dim ValviNixForumClassList As System.Collections.ArrayList = ValviNixForumClass(_ForumID)
            Rep.DataSource = ValviNixForumClassList : Rep.DataBind()
            For I = 0 To ValviNixForumClassList.Count - 1
                RepForum = CType(ValviNixForumClassList(I), ValviNixForum)
                TemploopRep = CType(Rep.Items(I).FindControl("ValviNixForumChild"), System.Web.UI.WebControls.Repeater)
                TemploopRep.DataSource = ValviNixForumChild(RepForum) : TemploopRep.DataBind()
                RepForum = Nothing
            Next

        End Sub
        ''' <summary>
        ''' With ForumID 5 the result holds the entry whose ForumID is 5, or nothing if none
        ''' matches; with ForumID 0 it holds every entry whose ParentID is 0, in source order.
        ''' </summary>
        Private Function ValviNixForumClass(ByVal ForumID As Integer) As System.Collections.ArrayList
            Dim ValviNixForumList As System.Collections.ArrayList, I As Integer
            Dim ValviNixForumClassList As New System.Collections.ArrayList(), RepForum As ValviNixForum
            ValviNixForumList = CType(_DataSource, System.Collections.ArrayList)
            For I = 0 To ValviNixForumList.Count - 1
                RepForum = CType(ValviNixForumList(I), ValviNixForum)
                If ForumID > 0 Then
                    If RepForum.ForumID = ForumID Then ValviNixForumClassList.Add(RepForum)
                Else
                    If RepForum.ParentID = 0 Then ValviNixForumClassList.Add(RepForum)
                End If
            Next
            Return ValviNixForumClassList
        End Function

        ''' <summary>
        ''' Scans the whole source once per class, so the work grows with classes times forums;
        ''' order follows the source list.
        ''' </summary>
        Private Function ValviNixForumChild(ByVal ValviNixForum As ValviNixForum) As System.Collections.ArrayList
            Dim ValviNixForumList As System.Collections.ArrayList, I As Integer
            Dim ValviNixForumChildList As New System.Collections.ArrayList(), RepForum As ValviNixForum
            ValviNixForumChildList.Clear()
            ValviNixForumList = CType(_DataSource, System.Collections.ArrayList)
            For I = 0 To ValviNixForumList.Count - 1
                RepForum = CType(ValviNixForumList(I), ValviNixForum)
                If RepForum.ParentID = ValviNixForum.ForumID Then ValviNixForumChildList.Add(RepForum)
            Next

            Return ValviNixForumChildList
        End Function

    End Class
End Namespace
