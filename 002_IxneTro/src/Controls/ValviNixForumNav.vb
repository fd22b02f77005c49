Imports System.Web
Imports IxneTro.Components 
Imports IxneTro.Components.DataProvider
Imports IxneTro.Components.Utils
Imports System.Text

Namespace Controls
    Public Class ValviNixForumNav
        Inherits System.Web.UI.UserControl

        Private _ForumID As Integer
        Private _WebSiteName As String, _Stats As String, _TableClass As String, _NavPic As String
        Private _ForumConfig As IxneTro.ValviNixCheck.ForumConfig
        ''' <summary>
        ''' _PageType picks the tail of the navigation string: 1 adds the current forum's ancestor
        ''' chain, 2 adds one title-and-URL entry, any other value adds nothing.
        ''' </summary>
        Private _PageType As Byte, _GetUrl As String, _GetTitle As String

        Public WriteOnly Property ForumConfig() As IxneTro.ValviNixCheck.ForumConfig
            Set(ByVal Value As IxneTro.ValviNixCheck.ForumConfig)
                _ForumConfig = Value
            End Set
        End Property
        Public WriteOnly Property ForumID() As Integer
            Set(ByVal Value As Integer)
                _ForumID = Value
            End Set
        End Property
        Public WriteOnly Property WebSiteName() As String
            Set(ByVal Value As String)
                _WebSiteName = Value
            End Set
        End Property
        Public WriteOnly Property Stats() As String
            Set(ByVal Value As String)
                _Stats = Value
            End Set
        End Property
        Public WriteOnly Property TableClass() As String
            Set(ByVal Value As String)
                _TableClass = Value
            End Set
        End Property
        Public WriteOnly Property NavPic() As String
            Set(ByVal Value As String)
                _NavPic = Value
            End Set
        End Property
        Public WriteOnly Property PageType() As Byte
            Set(ByVal Value As Byte)
                _PageType = Value
            End Set
        End Property
        Public WriteOnly Property GetUrl() As String
            Set(ByVal Value As String)
                _GetUrl = Value
            End Set
        End Property
        Public WriteOnly Property GetTitle() As String
            Set(ByVal Value As String)
                _GetTitle = Value
            End Set
        End Property
        Protected Overrides Sub Render(ByVal Writer As System.Web.UI.HtmlTextWriter)
            ' The string built here uses "@#" between a label and its forum ID, "$||$" between
            ' entries of one menu and "," between menus, and it starts with the site name paired
            ' with ID 0.
            Dim ValviNixForum As IxneTro.Components.ValviNixForumGroups = _ForumConfig.IIxneTroData.GetAllForum("")
            Dim sb As New StringBuilder, I As Integer, J As Integer, K As Integer, SubSb As StringBuilder
            Dim ForumList As IxneTro.Components.ValviNixForumNavs, ValviNixForumNav As IxneTro.Components.ValviNixForumNav, RepForum As IxneTro.Components.ValviNixForum
            Dim ParentForumList As ArrayList, ForumID As Integer
            sb.Append(_WebSiteName & "@#0")
            '生成论坛版块的导航
            For I = 0 To ValviNixForum.Count - 1
                RepForum = CType(ValviNixForum(I), IxneTro.Components.ValviNixForum)
                sb.Append("$||$")
                ' Top-level forums are marked with ╋; nested ones get one full-width space per
                ' ForumDepth level and then ├, e.g. depth 2 gives two spaces before ├. Names are
                ' HTML-encoded before they enter the string.
                If RepForum.ParentID = 0 Then
                    sb.Append("╋" & HttpUtility.HtmlEncode(RepForum.ForumName) & "@#" & RepForum.ForumID)
                Else
                    For K = 1 To RepForum.ForumDepth
                        sb.Append("　")
                    Next
                    sb.Append("├" & HttpUtility.HtmlEncode(RepForum.ForumName) & "@#" & RepForum.ForumID)
                End If
            Next
            If _PageType = 1 Then
                RepForum = _ForumConfig.IIxneTroData.GetSignerForum(_ForumID)
                ForumID = RepForum.ForumID
                ParentForumList = New ArrayList()
                ' Walks up ForumDepth + 1 levels: each lookup's first entry supplies the label for
                ' this menu and, through its ParentID, the forum ID for the next lookup; the
                ' remaining entries become the menu's indented items.
                For J = 0 To RepForum.ForumDepth
                    SubSb = New StringBuilder()
                    SubSb.Append(",")
                    ForumList = _ForumConfig.IIxneTroData.ValviNixForumNav(ForumID)
                    ' ForumList(0) is read without a check, so ValviNixForumNav must return at
                    ' least one entry for every ID on the chain.
                    ValviNixForumNav = CType(ForumList(0), IxneTro.Components.ValviNixForumNav)
                    ForumID = ValviNixForumNav.ParentID
                    SubSb.Append(HttpUtility.HtmlEncode(ValviNixForumNav.ForumName) & "@#" & ValviNixForumNav.ForumID)
                    For I = 1 To ForumList.Count - 1
                        SubSb.Append("$||$")
                        ValviNixForumNav = CType(ForumList(I), IxneTro.Components.ValviNixForumNav)
                        SubSb.Append("　├" & HttpUtility.HtmlEncode(ValviNixForumNav.ForumName) & "@#" & ValviNixForumNav.ForumID)
                    Next
                    ' Menus are collected from the current forum upward, so a forum at depth 2
                    ' yields its own menu, its parent's, then its grandparent's.
                    ParentForumList.Add(SubSb)
                Next
                ' Appending in reverse puts the top-level menu first and the current forum's menu
                ' last.
                For K = ParentForumList.Count - 1 To 0 Step -1
                    SubSb = CType(ParentForumList(K), StringBuilder)
                    sb.Append(SubSb.ToString())
                Next
                SubSb = Nothing : ParentForumList = Nothing
            ElseIf _PageType = 2 Then
                ' Both title and URL are HTML-encoded here and then JavaScript-escaped with the
                ' rest of the string when written.
                sb.Append("," & HttpUtility.HtmlEncode(_GetTitle) & "@#" & HttpUtility.HtmlEncode(_GetUrl))
            End If
            ' _TableClass, _NavPic and _Stats are written as given, without encoding.
            Writer.Write("<table border=0 Class=""" & _TableClass & """ align=center><tr><td width=10>")
            Writer.Write("<img border=0 src=""" & _NavPic & """>")
            Writer.Write("</td><td width=5%>")
            Writer.Write("<SCRIPT LANGUAGE=""JavaScript"">") : Writer.Write(Chr(10))
            Writer.Write("<!--Design By www.bbs-vendor.example") : Writer.Write(Chr(10))
            ' The whole string is escaped for a single-quoted JavaScript literal, and the external
            ' IxneTroNav.js is loaded only after both variables are defined.
            Writer.Write("var IxneTroNavClassList='") : Writer.Write(JsStringEncode(sb.ToString())) : Writer.Write("';") : Writer.Write(Chr(10))
            Writer.Write("var pagetype=" & _PageType & ";") : Writer.Write(Chr(10))
            Writer.Write("//-->") : Writer.Write(Chr(10))
            Writer.Write("</SCRIPT>") : Writer.Write(Chr(10))
            Writer.Write("<script type=""text/javascript"" language=""JavaScript1.2"" src=""Js/IxneTroNav.js""></script>")
            Writer.Write("</td><td align=left> → ")
            Writer.Write(_Stats)
            Writer.Write("</td></tr></table>")
        End Sub

        Private Shared Function JsStringEncode(ByVal Value As String) As String
            If Value Is Nothing Then Return ""
            Dim Result As New StringBuilder(), C As Char, I As Integer
            For I = 0 To Value.Length - 1
                C = Value.Chars(I)
                Select Case C
                    Case "\"c : Result.Append("\\")
                    Case "'"c : Result.Append("\'")
                    Case """"c : Result.Append("\""")
                    Case "<"c : Result.Append("\x3C")
                    Case ">"c : Result.Append("\x3E")
                    Case "&"c : Result.Append("\x26")
                    Case Else
                        If AscW(C) < 32 OrElse AscW(C) = &H2028 OrElse AscW(C) = &H2029 Then
                            Result.Append("\u" & AscW(C).ToString("X4"))
                        Else
                            Result.Append(C)
                        End If
                End Select
            Next
            Return Result.ToString()
        End Function

    End Class

End Namespace
