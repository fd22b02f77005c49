' Writes the Text string to the page after replacing each OldText entry with the ReplaceText entry
' at the same index. Both lists arrive as one string split on commas and NUL characters, and all
' three properties must be set before rendering.
Imports Microsoft.VisualBasic
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Controls
    Public Class ValviNixCommon
        Inherits System.Web.UI.UserControl
        Private _Text As String
        Private _OldText As String()
        Private _ReplaceText As String()

        Public WriteOnly Property Text() As String
            Set(ByVal Value As String)
                _Text = Value
            End Set
        End Property

        Public WriteOnly Property OldText() As String
            Set(ByVal Value As String)
                _OldText = Value.Split(ChrW(0), ","c)
            End Set
        End Property

        Public WriteOnly Property ReplaceText() As String
            Set(ByVal Value As String)
                _ReplaceText = Value.Split(ChrW(0), ","c)
            End Set
        End Property

        Protected Overloads Overrides Sub Render(ByVal Writer As System.Web.UI.HtmlTextWriter)
            Dim i As Integer

            For i = 0 To _ReplaceText.Length - 1
                ' The loop runs over ReplaceText's length, so OldText needs at least as many
                ' entries. Each replacement works on the result of the one before: Text "a-b" with
                ' OldText "a,b" and ReplaceText "b,c" becomes "b-b" and then "c-c".
                _Text = _Text.Replace(_OldText(i), _ReplaceText(i))
            Next

            Writer.Write(_Text)
        End Sub

    End Class
End Namespace
