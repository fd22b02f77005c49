Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports IxneTro.Components
Imports IxneTro.ValviNixCheck

Namespace Controls
    ''' <summary>
    ''' The pin form of the topic administration: its ValviNixItem template holds the check box
    ''' IsZTop (pin site-wide), shown only with CanZTopTopic; after it come the boards that may be
    ''' chosen, posted as ForumID: this board with CanTopTopic, every board with CanQTopTopic.
    ''' </summary>
    Public Class ValviNixTopTopic
        Inherits ValviNixMoveTopic
        Private _ForumConfig As ForumConfig
        Private _CanTopTopic, _CanZTopTopic, _CanQTopTopic As Boolean

        Public WriteOnly Property ForumConfig() As ForumConfig
            Set(ByVal Value As ForumConfig)
                _ForumConfig = Value
            End Set
        End Property

        Public WriteOnly Property CanTopTopic() As Boolean
            Set(ByVal Value As Boolean)
                _CanTopTopic = Value
            End Set
        End Property

        Public WriteOnly Property CanZTopTopic() As Boolean
            Set(ByVal Value As Boolean)
                _CanZTopTopic = Value
            End Set
        End Property

        Public WriteOnly Property CanQTopTopic() As Boolean
            Set(ByVal Value As Boolean)
                _CanQTopTopic = Value
            End Set
        End Property

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            Me.EnsureChildControls()
            Me.Controls(0).FindControl("IsZTop").Visible = _CanZTopTopic
            MyBase.Render(writer)
            For Each Forum As ValviNixForum In _ForumConfig.IIxneTroData.GetAllForum()
                If _CanQTopTopic Or (_CanTopTopic And Forum.ForumID = _ForumConfig.ForumID) Then
                    writer.Write("<input type=checkbox name=ForumID value=" & Forum.ForumID & IIf(Forum.ForumID = _ForumConfig.ForumID, " checked", "") & ">" & HttpUtility.HtmlEncode(Forum.ForumName) & "<br>")
                End If
            Next
        End Sub

    End Class
End Namespace
