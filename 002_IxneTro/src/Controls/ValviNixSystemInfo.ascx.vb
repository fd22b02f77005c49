' Writes the Text template after swapping in details about the visitor. {$GuestIP$} becomes the
' request's host address, while {$GuestOS$} and {$GuestBrowser$} come from matching segments of
' the User-Agent header. Text must be set before rendering.
Imports IxneTro.ValviNixCheck
Namespace Controls
Public Class ValviNixSystemInfo
    Inherits System.Web.UI.UserControl

    Private _Text As String
    Private _ForumConfig As ForumConfig

    Public WriteOnly Property Text() As String
        Set(ByVal Value As String)
            _Text = Value
        End Set
    End Property

    Public WriteOnly Property ForumConfig() As ForumConfig
        Set(ByVal Value As ForumConfig)
            _ForumConfig = Value
        End Set
    End Property

    Protected Overrides Sub Render(ByVal Writer As System.Web.UI.HtmlTextWriter)
        Dim StrArrProperty As String = System.Web.HttpContext.Current.Request.ServerVariables("HTTP_USER_AGENT")
        Dim arr As String()
        Dim Brower As String
        Dim OSName As String
        Dim BV As String
        Dim SV As String
        Dim T() As String

        ' A missing header becomes empty. Splitting it gives one element, so no branch below
        ' matches and both OS and browser stay empty.
        If StrArrProperty Is Nothing Then StrArrProperty = ""
        ' Splitting on NUL and ';' turns "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.1)" into
        ' segments where arr(1) is " MSIE 6.0" and arr(2) is " Windows NT 5.1)".
        arr = StrArrProperty.Split(New Char() {Chr(0), ";"c})

        If arr.Length > 1 AndAlso InStr(arr(1), "MSIE") > 0 Then
            Brower = "Microsoft Internet Explorer"
            ' Removing "MSIE" and keeping six characters turns " MSIE 6.0" into "  6.0", leading
            ' spaces included.
            BV = Left(Replace(arr(1), "MSIE", ""), 6)
        ElseIf arr.Length > 4 AndAlso InStr(arr(4), "Netscape") > 0 Then
            Brower = "Netscape "
            T = Split(arr(4), "/")
            ' The Netscape version is whatever follows the last '/' in the fifth segment.
            BV = T(UBound(T))
        End If

        If arr.Length > 2 Then
            ' The first test that matches wins, so the order of these checks decides the name. An
            ' unmatched segment leaves OSName as Nothing and its placeholder is replaced with
            ' empty text.
            If InStr(arr(2), "NT 5.2") > 0 Then
                OSName = "Windows 2003"
            ElseIf InStr(arr(2), "NT 5.1") > 0 Then
                OSName = "Windows XP"
            ElseIf InStr(arr(2), "NT 5.0") > 0 Then
                OSName = "Windows 2000"
            ElseIf InStr(arr(2), "9x") > 0 Then
                OSName = "Windows ME"
            ElseIf InStr(arr(2), "98") > 0 Then
                OSName = "Windows 98"
            ElseIf InStr(arr(2), "95") > 0 Then
                OSName = "Windows 95"
            End If
        End If

        Writer.Write(_Text.Replace("{$GuestIP$}", System.Web.HttpContext.Current.Request.UserHostAddress).Replace("{$GuestOS$}", OSName).Replace("{$GuestBrowser$}", Brower & BV))
    End Sub

End Class
End Namespace
