' Renders an HTML select list of a forum's topic modes. Option labels come from the
' comma-separated list in forum field 28 and the option values from field 30 at the same position.
' A leading option with value 0 shows DefaultText.
Imports IxneTro.ValviNixCheck, IxneTro.Components, System.Web.UI
Namespace Controls
Public Class ValviNixTopicMode
    Inherits System.Web.UI.UserControl

    Private _DefaultText As String
    Private _Selected As String
    ''' <summary>
    ''' The select is posted under this name unless Name is set.
    ''' </summary>
    Private _Name As String = "TopicMode"
    Private _ValviNixForum As ValviNixForum

    Public WriteOnly Property DefaultText() As String
        Set(ByVal Value As String)
            _DefaultText = Value
        End Set
    End Property

    Public WriteOnly Property Name() As String
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property

    Public WriteOnly Property ValviNixForum() As ValviNixForum
        Set(ByVal Value As ValviNixForum)
            _ValviNixForum = Value
        End Set
    End Property

    Protected Overrides Sub Render(ByVal Writer As HtmlTextWriter)
        Dim arr() As String = Split(_ValviNixForum(28), ",")
        Dim arr2() As String = Split(_ValviNixForum(30), ",")
        Dim i As Integer
        Dim Sb As New System.Text.StringBuilder

        '=========================专题==========================================
        Sb.Append("<Select name=""" & _Name & """>")
        Sb.Append("<option value=""0"">" & _DefaultText & "</option>")

        ' The loop stops one short of the last split element, so "A,B," yields the options A and
        ' B. arr2 must have at least as many entries, or indexing it fails.
        For i = 0 To arr.Length - 2
            Sb.Append("<option value=""" & arr2(i) & """>" & arr(i) & "</option>")
        Next i

        Sb.Append("</Select>")

        Writer.Write(Sb.ToString)
    End Sub


End Class
End Namespace
