Imports System.Text.RegularExpressions
Namespace ValviNixUBB
    ''' <summary>
    ''' Finds which UBB codes a post's content holds, as the list ",n,n," that
    ''' ValviNixUBB.ValviNix_UbbCode reads back: only the codes listed there are converted.
    ''' </summary>
    Public Class IncUBB
        Private Shared ReadOnly Codes() As String = { _
            "&#|var|function|meta|script|js:|about:|file:|document\.cookie|vbs:|frame|on(mouse|exit|error|click|key|load)", _
            "\[IMG\]", "\[UPLOAD=", "\[DIR=", "\[QT=", "\[MP=", "\[RM=", "\[sound\]", "\[FLASH", "", "", "", "", "", _
            "\[REPLYVIEW\]", "", "\[URL", "\[EMAIL", "http:", "https:", "ftp:", "rtsp:", "mms:", "\[HTML\]", "\[code\]", _
            "\[COLOR=", "\[FACE=", "\[ALIGN=", "\[QUOTE\]", "\[fly\]", "\[move\]", "\[SHADOW=", "\[GLOW=", "\[SIZE=", _
            "\[i\]", "\[b\]", "\[u\]", "\[em", "(www|cn)\."}

        Public Function UBBInc(ByVal Content As String) As String
            Dim Result As String = ","
            For I As Integer = 0 To Codes.Length - 1
                If Codes(I) <> "" AndAlso Regex.IsMatch(Content, Codes(I), RegexOptions.IgnoreCase) Then Result &= I & ","
            Next
            Return Result
        End Function
    End Class
End Namespace
