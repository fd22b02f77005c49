' Renders a one-line pager that lists every page as a bracketed number after a total count. The
' current page is plain text and every other page is a link built from FileUrl plus "&Page=n".
' There is no windowing, so 200 records at 20 per page produce ten entries.
Imports IxneTro.ValviNixCheck,System.Web.UI
Namespace Controls
Public Class ValviNixSplitPage2
    Inherits System.Web.UI.UserControl

    Private _TotalRec As Integer
    Private _EveryPage As Integer
    Private _CurrentPage As Integer
    Private _FileUrl As String

    Private _DefaultText As String = "本主题帖数"

    Public WriteOnly Property TotalRec() As Integer
        Set(ByVal Value As Integer)
            _TotalRec = Value
        End Set
    End Property

    Public WriteOnly Property EveryPage() As Integer
        Set(ByVal Value As Integer)
            _EveryPage = Value
        End Set
    End Property

    Public WriteOnly Property CurrentPage() As Integer
        Set(ByVal Value As Integer)
            _CurrentPage = Value
        End Set
    End Property
    Public WriteOnly Property FileUrl() As String
        Set(ByVal Value As String)
            _FileUrl = Value
        End Set
    End Property

    Public WriteOnly Property DefaultText() As String
        Set(ByVal Value As String)
            _DefaultText = Value
        End Set
    End Property


    Protected Overrides Sub Render(ByVal Writer As HtmlTextWriter)
        Dim Sb As New System.Text.StringBuilder
        Dim I, PageCount As Integer

        If _EveryPage = 0 Then _EveryPage = 20

        ' Unlike ValviNixSplitPage, zero records give pageCount 0 here. The clamp then sets
        ' CurrentPage to 0 and then to 1, and the loop runs no times, so only the count text is
        ' written.
        If _TotalRec Mod _EveryPage = 0 Then
            pageCount = _TotalRec \ _EveryPage
        Else
            pageCount = _TotalRec \ _EveryPage + 1
        End If


        If _CurrentPage > pageCount Then _CurrentPage = pageCount
        If _CurrentPage < 1 Then _CurrentPage = 1


        ' DefaultText is followed by the bold total and a full-width comma.
        Sb.Append(_DefaultText & "<b>" & _TotalRec & "，</b>分页：")

        For i = 1 To pageCount
            If i = _CurrentPage Then
                Sb.Append("<font Class=FontClass1>[" & i.ToString & "]</font>   ")
            Else
                Sb.Append("<a href='" & _FileUrl & "&Page=" & i.ToString & "'>[" & i.ToString & "]</a>   ")
            End If
            If i = pageCount Then Exit For
        Next


        Writer.Write(Sb.ToString)

    End Sub

End Class
End Namespace
