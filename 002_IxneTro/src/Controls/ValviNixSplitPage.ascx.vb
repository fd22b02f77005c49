' Renders a pager bar for a record list as one HTML table in place of the control's markup. The
' page count comes from TotalRec and EveryPage, and CurrentPage is clamped into range. The
' numbered links cover a window of ten pages around the current one, with links for first page,
' previous ten, next ten and last page. Each link is built as FileUrl plus "&Page=n", so FileUrl
' must already carry a query string. All properties are write-only and must be set before Render
' runs.
Imports IxneTro.ValviNixCheck,System.Web.UI
Namespace Controls
Public Class ValviNixSplitPage
    Inherits System.Web.UI.UserControl

    Private _TotalRec As Integer
    Private _EveryPage As Integer
    Private _CurrentPage As Integer
    Private _FileUrl As String
    Private _TableClass As String

    ''' <summary>
    ''' Label printed before the total record count in the header cell.
    ''' </summary>
    Private _DefaultText As String = "主题数"
    ''' <summary>
    ''' Zero adds a "go to page" text box and submit button; any other value leaves them out.
    ''' </summary>
    Private _SplitType As Byte = 0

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

    Public WriteOnly Property TableClass() As String
        Set(ByVal Value As String)
            _TableClass = Value
        End Set
    End Property

    Public WriteOnly Property DefaultText() As String
        Set(ByVal Value As String)
            _DefaultText = Value
        End Set
    End Property

    Public WriteOnly Property SplitType() As Byte
        Set(ByVal Value As Byte)
            _SplitType = Value
        End Set
    End Property

    Protected Overrides Sub Render(ByVal Writer As HtmlTextWriter)
        Dim Sb As New System.Text.StringBuilder
        Dim I, PageCount, ArrowPage As Integer

        ' An unset or zero EveryPage falls back to 20, which also keeps the Mod and integer
        ' division below from dividing by zero.
        If _EveryPage = 0 Then _EveryPage = 20

        ' The page count rounds up: 45 records at 20 per page give 3 pages, while 40 give 2, and
        ' no records give 1.
        If _TotalRec Mod _EveryPage = 0 AndAlso _TotalRec > 0 Then
            pageCount = _TotalRec \ _EveryPage
        Else
            pageCount = _TotalRec \ _EveryPage + 1
        End If


        ' The current page is kept between 1 and the page count.
        If _CurrentPage > pageCount Then _CurrentPage = pageCount
        If _CurrentPage < 1 Then _CurrentPage = 1

        ' ArrowPage is the zero-based index of the ten-page window that holds the current page:
        ' page 23 gives 22 \ 10 = 2, which is the window for pages 21 to 30; page 10 gives 0, the
        ' window for pages 1 to 10. Both branches compute the same value.
        If (_CurrentPage - 1) = 0 Then
            ArrowPage = (_CurrentPage - 1) \ 10
        Else
            ArrowPage = (_CurrentPage - 1) \ 10
        End If

        Sb.Append("<TABLE cellSpacing=""1"" cellPadding=""3"" border=""0"" class=""" & _TableClass & """ align=center><tr><td align=left>" )
        Sb.Append("页次：<b>" & _CurrentPage & "</b>/<b>" & pageCount & "</b>页 每页<b>" & _EveryPage & "</b> " & _DefaultText & "<b>" & _TotalRec & "</b></td><td align=right>分页：")

        ' The first-page glyph is plain text on page 1 and a link to Page=1 on any other page.
        If _CurrentPage = 1 Then
            Sb.Append("<font face=webdings Class=FontClass1>9</font>   ")
        Else
            Sb.Append("<a href='" & _FileUrl & "&Page=1' title=首页><font face=webdings>9</font></a>   ")
        End If

        ' The previous-ten link goes to the last page of the previous window: from page 23 it
        ' targets page 20. It is not shown in the first window.
        If (ArrowPage * 10) > 0 Then
            Sb.Append("<a href='" & _FileUrl & "&Page=" & (ArrowPage * 10).ToString & "' title=上十页><font face=webdings>7</font></a>   ")
        End If

        Sb.Append("<B>")
        For i = ArrowPage * 10 + 1 To ArrowPage * 10 + 10
            If i = _CurrentPage Then
                Sb.Append("<font Class=FontClass1>" & i.ToString & "</font>   ")
            Else
                Sb.Append("<a href='" & _FileUrl & "&Page=" & i.ToString & "'>" & i.ToString & "</a>   ")
            End If
            If i >= pageCount Then Exit For
        Next
        Sb.Append("</B>")

        ' After a full window the loop leaves i one past its end, for example 31 for pages 21 to
        ' 30, which is the first page of the next window. An early exit leaves i inside the
        ' window, so no link is added.
        If i > ArrowPage * 10 + 10 AndAlso i <= pageCount Then Sb.Append("<a href='" & _FileUrl & "&Page=" & i.ToString & "' title=下十页><font face=webdings>8</font></a>   ")

        ' The last-page glyph is plain on the final page and otherwise links to pageCount.
        If _CurrentPage >= pageCount Then
            Sb.Append("<font face=webdings Class=FontClass1>:</font>   ")
        Else
            Sb.Append("<a href='" & _FileUrl & "&Page=" & pageCount.ToString & "' title=尾页><font face=webdings>:</font></a>   ")
        End If

        If _SplitType = 0 Then
            ' The box is named Page and prefilled with the clamped current page.
            Sb.Append("转到:<input type=text name=Page size=3 maxlength=10  value=" & _CurrentPage & "><input type=submit value=Go name=submit>")
        End If

        Sb.Append("</td></tr></table>" )

        ' MyBase.Render is not called, so only this string reaches the output.
        Writer.Write(Sb.ToString)

    End Sub

End Class
End Namespace
