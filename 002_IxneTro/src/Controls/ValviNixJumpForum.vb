Imports System.Web
Imports IxneTro.Components 
Imports IxneTro.Components.DataProvider
Imports IxneTro.Components.Utils
Imports System.Text

Namespace Controls
    Public Class ValviNixJumpForum
        Inherits System.Web.UI.UserControl
        ''' <summary>
        ''' _Selected is scratch state for Render: it holds " Selected" for the current option only
        ''' and is cleared after each one.
        ''' </summary>
        Private _JumpUrl As String, _DefaultText As String, _Selected As String, _IsJump As Boolean = True
        Private _Name As String = "NewParentID"
        ''' <summary>
        ''' _ParentID -1 is the default and means "select the forum from the query string"; 0 turns
        ''' preselection off.
        ''' </summary>
        Private _ParentID As Integer = -1, _NoDefault As Boolean = False

        Public WriteOnly Property JumpUrl() As String
            Set(ByVal Value As String)
                _JumpUrl = Value
            End Set
        End Property
        Public WriteOnly Property DefaultText() As String
            Set(ByVal Value As String)
                _DefaultText = Value
            End Set
        End Property
        Public WriteOnly Property IsJump() As Boolean
            Set(ByVal Value As Boolean)
                _IsJump = Value
            End Set
        End Property

        Public WriteOnly Property Name() As String
            Set(ByVal Value As String)
                _Name = Value
            End Set
        End Property
        Public WriteOnly Property ParentID() As Integer
            Set(ByVal Value As Integer)
                _ParentID = Value
            End Set
        End Property

        Public WriteOnly Property NoDefault() As Boolean
            Set(ByVal Value As Boolean)
                _NoDefault = Value
            End Set
        End Property
        Protected Overrides Sub Render(ByVal Writer As System.Web.UI.HtmlTextWriter)
            Dim ValviNixForumHTML As New StringBuilder(), I As Integer, J As Integer
            ' The forum list comes straight from the data provider, not from a ForumConfig.
            Dim ValviNixForumDB As IIxneTroData = DataProvider.Instance()
            Dim ValviNixJumpForumList As IxneTro.Components.ValviNixJumpForums = ValviNixForumDB.ValviNixJumpForum()
            Dim ValviNixJumpForum As IxneTro.Components.ValviNixJumpForum
            If _IsJump Then
                ' In jump mode the select is always named ForumJumpList, and changing it navigates
                ' to _JumpUrl plus the chosen value unless that value is empty; _JumpUrl is placed
                ' unescaped inside the script attribute.
                ValviNixForumHTML.Append("<select name=""ForumJumpList"" onchange=""if(this.options[this.selectedIndex].value!=''){location='" & _JumpUrl & "'+this.options[this.selectedIndex].value;}"">")
            Else
                ValviNixForumHTML.Append("<select name=""" & _Name & """>")
            End If
            ValviNixForumHTML.Append(Chr(10))
            ' The default option has value 0, so picking it in jump mode still navigates, to
            ' _JumpUrl followed by 0.
            If Not _NoDefault Then ValviNixForumHTML.Append("<option value=""0"">" & _DefaultText & "</option>")
            For I = 0 To ValviNixJumpForumList.Count - 1
                ValviNixJumpForum = CType(ValviNixJumpForumList(I), IxneTro.Components.ValviNixJumpForum)
                ' A positive _ParentID selects the forum with that ID; -1 compares each ID as text
                ' with the ForumID query parameter, so "7" matches forum 7 but "07" does not; any
                ' other value selects nothing.
                If _ParentID > 0 Then
                    If _ParentID = ValviNixJumpForum.ForumID Then _Selected = " Selected"
                ElseIf _ParentID = -1 Then
                    If ValviNixJumpForum.ForumID.ToString() = HttpContext.Current.Request.QueryString("ForumID") Then _Selected = " Selected"
                End If
                ' Depth 0 gets ╋; depth n gets n full-width spaces and then ├, e.g. depth 1 shows
                ' one space before ├.
                If ValviNixJumpForum.ForumDepth = 0 Then
                    ValviNixForumHTML.Append("<option value=""" & ValviNixJumpForum.ForumID & """" & _Selected & ">╋" & HttpUtility.HtmlEncode(ValviNixJumpForum.ForumName) & "</option>")
                Else
                    ValviNixForumHTML.Append("<option value=""" & ValviNixJumpForum.ForumID & """" & _Selected & ">")
                    For J = 1 To ValviNixJumpForum.ForumDepth
                        ValviNixForumHTML.Append("　")
                    Next
                    ValviNixForumHTML.Append("├" & HttpUtility.HtmlEncode(ValviNixJumpForum.ForumName) & "</option>")
                End If
                ValviNixForumHTML.Append(Chr(10))
                _Selected = ""
            Next
            ValviNixForumHTML.Append("</select>")
            Writer.Write(ValviNixForumHTML.ToString())
        End Sub

    End Class
End Namespace
