' Stand-in for the outside editor control ValviNixEditors.ValviNixEditor (not to be had here):
' a plain textarea named by the control's ID, so that the upload page's script can write into
' parent.Form1.MyValviNixEditor; the posted text comes back in Text.
Imports System.Web
Imports System.Web.UI

Namespace ValviNixEditors

    Public Class ValviNixEditor
        Inherits System.Web.UI.WebControls.WebControl
        Implements IPostBackDataHandler

        Private _Text As String
        Public IsHtml As Boolean
        Public UbbPath As String

        Public Property Text() As String
            Get
                Return If(_Text, "")
            End Get
            Set(ByVal Value As String)
                _Text = Value
            End Set
        End Property

        ' As a real editor does, the posted text replaces a Text set while the page was built.
        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            If Page IsNot Nothing Then Page.RegisterRequiresPostBack(Me)
        End Sub

        Public Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As System.Collections.Specialized.NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            If postCollection(ID) IsNot Nothing Then _Text = postCollection(ID)
            Return False
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
        End Sub

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            writer.Write("<textarea name=""" & ID & """ id=""" & ID & """ rows=""14"" cols=""90"">" & Text & "</textarea>")
        End Sub

    End Class

End Namespace
